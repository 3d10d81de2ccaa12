''' <summary>
''' Shows one parish picnic registration as read-only labels. The host sets PicnicID, and on Load
''' the control reads the matching as_PicnicForm row and HTML-encodes each text column into its
''' label, while Alumnus and Former are shown as YES or NO. If no row matches, the census panel is
''' hidden and lblError shows a not-found message instead. If PicnicID is still zero, nothing is
''' queried and the labels keep their markup values. The Finally block closes the reader and
''' connection on every path, including the early exit.
''' </summary>
Public MustInherit Class PicnicView
    Inherits System.Web.UI.UserControl
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents pnlViewCensus As System.Web.UI.WebControls.Panel
    Protected WithEvents lblLName As System.Web.UI.WebControls.Label
    Protected WithEvents lblMaidenName As System.Web.UI.WebControls.Label
    Protected WithEvents lblYrGraduate As System.Web.UI.WebControls.Label
    Protected WithEvents lblComments As System.Web.UI.WebControls.Label
    Protected WithEvents lblPhone As System.Web.UI.WebControls.Label
    Protected WithEvents lblFormerPos As System.Web.UI.WebControls.Label
    Protected WithEvents lblFormerPosYears As System.Web.UI.WebControls.Label
    Protected WithEvents lblAlumnus As System.Web.UI.WebControls.Label
    Protected WithEvents lblFormer As System.Web.UI.WebControls.Label
    Protected WithEvents lblNoAttendingsAdult As System.Web.UI.WebControls.Label
    Protected WithEvents lblNoAttendingsChild As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


#Region " Code Dealing with Page Properties Goes Here "

    ''' <summary>
    ''' Must be assigned by the host before this control's Load runs, because Page_Load reads it
    ''' there.
    ''' </summary>
    Private _PicnicID As Integer
    Public Property PicnicID() As Integer
        Get
            Return _PicnicID
        End Get
        Set(Value As Integer)
            _PicnicID = Value
        End Set
    End Property
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Zero is the Integer default, so it stands for "no record chosen" and skips the query
        ' entirely.
        If Not (_PicnicID = 0) Then

            Dim cmd As New SqlClient.SqlCommand
            Dim conn As New SqlClient.SqlConnection(Configuration.ConfigurationSettings.AppSettings("sConnection"))
            Dim dr As SqlClient.SqlDataReader
            With cmd
                .CommandText = "Select * from as_PicnicForm where ID=" & _PicnicID
                .Connection = conn
                .CommandType = CommandType.Text
                Try
                If conn.State = ConnectionState.Closed Then conn.Open()
                dr = .ExecuteReader
                ' Only the first returned row is used.
                If dr.Read Then

                        lblLName.Text = Server.HtmlEncode(dr("LastName"))
                        lblNoAttendingsAdult.Text = Server.HtmlEncode(dr("AttendingsAdult"))
                        lblNoAttendingsChild.Text = Server.HtmlEncode(dr("AttendingsChildren"))
                        lblMaidenName.Text = Server.HtmlEncode(dr("MaidenName"))
                        ' Builds "(ext) number", so PhoneExt 613 and Phone 555-0100 give "(613)
                        ' 555-0100" before encoding.
                        lblPhone.Text = Server.HtmlEncode("(" & dr("PhoneExt") & ") " & dr("Phone"))
                        ' The output is one of two fixed literals, so it needs no encoding.
                        lblAlumnus.Text = IIf(dr("Alumnus"), "YES", "NO")
                        ' ToString turns a null year into an empty string.
                        lblYrGraduate.Text = Server.HtmlEncode(dr("GraduateYear").ToString())
                        lblFormer.Text = IIf(dr("Former"), "YES", "NO")
                        lblFormerPos.Text = Server.HtmlEncode(dr("FormerPosition"))
                        lblFormerPosYears.Text = Server.HtmlEncode(dr("FormerYears"))
                        lblComments.Text = Server.HtmlEncode(dr("Comments"))

                Else
                    lblError.Text = "<BR><p align=center><span class=maintitle2><b>No parish picnic registration record data found !</b></span></p><BR>"
                    lblError.Visible = True
                    pnlViewCensus.Visible = False
                    ' Finally still runs after Exit Sub, and its state check keeps it from closing
                    ' the connection a second time.
                    If conn.State = ConnectionState.Open Then conn.Close()
                    Exit Sub
                End If
                Finally
                    ' dr stays Nothing if opening the connection or ExecuteReader throws, so it is
                    ' checked before closing.
                    If Not dr Is Nothing Then dr.Close()
                    If conn.State = ConnectionState.Open Then conn.Close()
                End Try
            End With

        End If

    End Sub
End Class
