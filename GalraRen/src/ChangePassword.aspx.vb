Public Class ChangePassword
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents ChangeTeacherPass1 As GalraRen.ChangeTeacherPass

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
        If Session.IsNewSession OrElse Session("TeacherLoginID") Is Nothing Then
            ' Redirect with True ends the response, so a new or not logged-in session never reaches
            ' the TeacherID assignment below.
            Response.Redirect("../admins/Login.aspx", True)
        End If

        ' The control gets the session's TeacherLoginID on every load, postbacks included.
        ChangeTeacherPass1.TeacherID = Session("TeacherLoginID").ToString()
    End Sub

    Private Sub ChangeTeacherPass1_PasswordChanged() Handles ChangeTeacherPass1.PasswordChanged

    End Sub
End Class
