Option Strict On
Option Explicit On 

Public Class ViewPicnicForm
    Inherits System.Web.UI.Page

    Protected WithEvents PicnicView1 As GalraRen.PicnicView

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Request.Item looks for ID in the query string, form, cookies, then server variables.
        ' Text that is not a whole number makes CInt throw.
        PicnicView1.PicnicID = CInt(Request.Item("ID"))
    End Sub

End Class
