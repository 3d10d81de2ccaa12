''' <summary>
''' Shows a label with the number of banner hit rows stored for one page, zero-padded to eight
''' digits. The host sets PageID before Load runs. Page_Load runs the count query only on the first
''' request, not on postbacks. ReloadCounter runs the same query on demand, for example after the
''' host changes PageID. Each query opens its own connection from the sConnection app setting and
''' closes it when done.
''' </summary>
Public MustInherit Class Counter
    Inherits System.Web.UI.UserControl

    Protected WithEvents lblCounter As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region
    ''' <summary>
    ''' Defaults to 0 when the host never sets PageID, so the query then counts rows for Page_ID 0.
    ''' </summary>
    Private _PageID As Integer
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

    Public Property PageID() As Integer
        Get
            Return _PageID
        End Get
        Set(ByVal Value As Integer)
            _PageID = Value
        End Set
    End Property


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            Dim cnString As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Dim cnCounter As New System.Data.SqlClient.SqlConnection(cnString)
            If cnCounter.State = ConnectionState.Closed Then cnCounter.Open()
            Dim cmdCounter As New System.Data.SqlClient.SqlCommand
            With cmdCounter
                .Connection = cnCounter
                .CommandType = CommandType.Text
                ' Count(Banner_ID) skips rows whose Banner_ID is null, and a page with no rows
                ' yields 0.
                .CommandText = "Select Count(Banner_ID) from as_BannerHits where Page_ID=" & _PageID
                lblCounter.Text = .ExecuteScalar.ToString
                ' Pads the count to at least eight digits, so 42 becomes 00000042; a count with
                ' more digits is left whole.
                lblCounter.Text = "Hit Counts for this page: " & lblCounter.Text.PadLeft(8, "0"c)
                .Dispose()
            End With
            If cnCounter.State = ConnectionState.Open Then cnCounter.Close()
            cnCounter.Dispose()
        End If
    End Sub
    Public Sub ReloadCounter()
        Dim cnString As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        Dim cnCounter As New System.Data.SqlClient.SqlConnection(cnString)
        Try
        If cnCounter.State = ConnectionState.Closed Then cnCounter.Open()
        Dim cmdCounter As New System.Data.SqlClient.SqlCommand
        With cmdCounter
            .Connection = cnCounter
            .CommandType = CommandType.Text
            .CommandText = "Select Count(Banner_ID) from as_BannerHits where Page_ID=" & _PageID
            lblCounter.Text = cmdCounter.ExecuteScalar.ToString
            lblCounter.Text = "Hit Counts for this page: " & lblCounter.Text.PadLeft(8, "0"c)
            .Dispose()
        End With
        Finally
        ' The Finally block releases the connection even when Open or the query throws.
        If cnCounter.State = ConnectionState.Open Then cnCounter.Close()
        cnCounter.Dispose()
        End Try
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload

    End Sub

End Class
