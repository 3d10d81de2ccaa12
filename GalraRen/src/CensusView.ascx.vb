''' <summary>
''' Displays one census record and up to five of its children as read-only labels for the ID given
''' in CensusID. Page_Load reads the as_Census row over one connection and one command, fills the
''' adult labels, then reuses that command to query as_Children by the record's ID. CensusID must be
''' set before the Load event. Because of On Error Resume Next, any failing statement is skipped and
''' that label keeps its markup text.
''' </summary>
Public MustInherit Class CensusView
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Left at the Integer default of 0, this makes Page_Load return without touching the labels or
    ''' the database.
    ''' </summary>
    Public Property CensusID() As Integer
        Get
            Return _CensusID
        End Get
        Set(ByVal Value As Integer)
            _CensusID = Value
        End Set
    End Property
    Private _CensusID As Integer

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' put user code to initialize the page here
        On Error Resume Next
        If _CensusID = 0 Then Return

        Dim cmData As New SqlClient.SqlCommand
        Dim cnData As New SqlClient.SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
        Dim dr As SqlClient.SqlDataReader

        With cmData
            .CommandText = "Select * from as_Census where ID=@ID"
            .Parameters.Add(New SqlClient.SqlParameter("@ID", CObj(_CensusID)))
            .Connection = cnData
            .CommandType = CommandType.Text

            ' Opening only when closed keeps the second query from opening a connection that is
            ' already open.
            If cnData.State = ConnectionState.Closed Then cnData.Open()
            dr = .ExecuteReader

            ' With no row for the ID, the error message replaces the whole view panel, and the
            ' connection is closed here because Exit Sub skips the close at the end.
            If dr.Read = False Then
                lblError.Text = "<BR><p align=center><span class=maintitle2><b>No census data found !</b></span></p><BR>"
                lblError.Visible = True
                pnlViewCensus.Visible = False
                If cnData.State = ConnectionState.Open Then cnData.Close()
                Exit Sub
            End If

            lblLName.Text = Server.HtmlEncode(dr("LName"))
            lblFName1.Text = Server.HtmlEncode(dr("FName1"))
            lblFName2.Text = Server.HtmlEncode(dr("FName2"))

            lblAddress1.Text = Server.HtmlEncode(dr("Address1"))
            lblAddress2.Text = Server.HtmlEncode(dr("Address2"))

            lblPhone1.Text = Server.HtmlEncode(dr("Phone1"))
            lblPhone2.Text = Server.HtmlEncode(dr("Phone2"))

            lblEmail1.Text = Server.HtmlEncode(dr("Email1"))
            lblEmail2.Text = Server.HtmlEncode(dr("Email2"))

            lblEmployment1.Text = Server.HtmlEncode(dr("PlaceofEmployment1"))
            lblEmployment2.Text = Server.HtmlEncode(dr("PlaceofEmployment2"))

            lblJobTitle1.Text = Server.HtmlEncode(dr("PlacementTitle1"))
            lblJobTitle2.Text = Server.HtmlEncode(dr("PlacementTitle2"))

            lblTalent1.Text = Server.HtmlEncode(dr("Talents1"))
            lblTalent2.Text = Server.HtmlEncode(dr("Talents2"))

            ' When the flag is false or has no value, both graduate labels keep their markup text.
            If Not IsDBNull(dr("GalraRenGraduate1")) AndAlso dr("GalraRenGraduate1") Then
                lblGraduate1.Text = "Yes"
                lblYrGraduate1.Text = Server.HtmlEncode(dr("GraduateDate1"))
            End If

            If Not IsDBNull(dr("GalraRenGraduate2")) AndAlso dr("GalraRenGraduate2") Then
                lblGraduate2.Text = "Yes"
                lblYrGraduate2.Text = Server.HtmlEncode(dr("GraduateDate2"))
            End If

            lblMarital1.Text = Server.HtmlEncode(dr("MaritalStatus1"))
            lblMarital2.Text = Server.HtmlEncode(dr("MaritalStatus2"))

            lblMaidenName.Text = Server.HtmlEncode(dr("MaidenName"))

            lblReason.Text = Server.HtmlEncode(dr("ReasonToLeave"))
            ' Leading and trailing spaces are trimmed first, so a reason of only spaces leaves the
            ' title as it is in the markup.
            If lblReason.Text.Trim.Length > 0 Then lblLeftTitle.Text = "We have left Riverside Community Church. We left the parish because:"

            .CommandText = "SELECT * FROM as_Children WHERE CensusID=@CensusID"
            .Parameters.Clear()
            ' The ID is read before dr.Close, because a closed reader can no longer be read. The
            ' reader must also be closed before the next ExecuteReader on the same connection.
            .Parameters.Add(New SqlClient.SqlParameter("@CensusID", dr("ID")))
            dr.Close()
            .CommandType = CommandType.Text
            .Connection = cnData
            If cnData.State = ConnectionState.Closed Then cnData.Open()
            dr = .ExecuteReader()
        End With

        ' Each Read moves to the next child row, so only the first five rows fill slots 1 to 5, in
        ' whatever order the query returns them. With two children, slots 3 to 5 keep their markup
        ' text.
        If dr.Read = True Then
            lblChild1.Text = Server.HtmlEncode(dr("ChildName"))
            lblAge1.Text = Server.HtmlEncode(dr("Age"))
            lblSchool1.Text = Server.HtmlEncode(dr("School"))
        End If

        If dr.Read = True Then
            lblChild2.Text = Server.HtmlEncode(dr("ChildName"))
            lblAge2.Text = Server.HtmlEncode(dr("Age"))
            lblSchool2.Text = Server.HtmlEncode(dr("School"))
        End If

        If dr.Read = True Then
            lblChild3.Text = Server.HtmlEncode(dr("ChildName"))
            lblAge3.Text = Server.HtmlEncode(dr("Age"))
            lblSchool3.Text = Server.HtmlEncode(dr("School"))
        End If

        If dr.Read = True Then
            lblChild4.Text = Server.HtmlEncode(dr("ChildName"))
            lblAge4.Text = Server.HtmlEncode(dr("Age"))
            lblSchool4.Text = Server.HtmlEncode(dr("School"))
        End If

        If dr.Read = True Then
            lblChild5.Text = Server.HtmlEncode(dr("ChildName"))
            lblAge5.Text = Server.HtmlEncode(dr("Age"))
            lblSchool5.Text = Server.HtmlEncode(dr("School"))
        End If

        ' This is the only close on the success path. An error before this line skips the
        ' statement that failed but still reaches this line.
        If cnData.State = ConnectionState.Open Then cnData.Close()

    End Sub
End Class
