Option Compare Text
Option Strict On
Option Explicit On
Public Class DefaultPage
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        If Not Request.QueryString("action") Is Nothing Then
            ' Option Compare Text makes this match in any case.
            If Request.QueryString("action").ToLower = "logout" Then
                ' The session and the forms ticket are both dropped. The redirect carries no
                ' action, so it does not sign out again.
                Session.Abandon()
                System.Web.Security.FormsAuthentication.SignOut()
                Response.Redirect("default.aspx")
            End If
        End If
    End Sub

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

End Class
