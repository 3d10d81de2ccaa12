Public Class ViewCensus
    Inherits System.Web.UI.Page

    Protected WithEvents CensusView1 As GalraRen.CensusView

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Request checks the query string, then form, cookies and server variables. A missing ID
        ' gives 0; a non-numeric ID throws InvalidCastException.
        CensusView1.CensusID = CInt(Request("ID"))
    End Sub

End Class
