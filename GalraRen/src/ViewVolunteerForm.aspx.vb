Option Strict On
Option Explicit On 

Public Class ViewVolunteerForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' This field name must match the control's ID in the .aspx markup, or ASP.NET leaves it
    ''' Nothing.
    ''' </summary>
    Protected WithEvents VolunteerView1 As GalraRen.VolunteerView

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

    End Sub

End Class
