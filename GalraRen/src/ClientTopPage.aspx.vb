Option Compare Text

''' <summary>
''' MustInherit: it is only created through a class deriving from it, such as the one ASP.NET
''' generates for the markup. Option Compare Text makes string comparisons in this file
''' case-insensitive.
''' </summary>
Public MustInherit Class ClientTopPage
    Inherits System.Web.UI.UserControl

    Private bChurchSelected As Boolean = False

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents imgSchool As System.Web.UI.WebControls.Image
    Protected WithEvents imgCalender As System.Web.UI.WebControls.Image
    Protected WithEvents imgChurch As System.Web.UI.WebControls.Image
    Protected WithEvents imgEvents As System.Web.UI.WebControls.Image
    Protected WithEvents imgContact As System.Web.UI.WebControls.Image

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

    End Sub

    Private Sub imgChurch_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgChurch.PreRender

    End Sub

End Class
