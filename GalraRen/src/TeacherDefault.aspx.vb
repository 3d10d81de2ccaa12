Option Strict Off
Option Explicit On

Imports System.Web.UI.WebControls

Public Class TeacherDefault
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents lnkTeacherLogout As System.Web.UI.WebControls.LinkButton

	'NOTE: The following procedure is required by the Web Form Designer
	'DO NOT modify it using the code editor.
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' This page never renders; every request is redirected, and only whether the session is new is
	''' checked, not sign-in.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'someone lose focus on this page so we redirect him/her to the Login page
		If Session.IsNewSession Then
			' Passing True ends the response here, so nothing after the redirect runs.
			Response.Redirect("../admins/Login.aspx", True)
		Else
			Response.Redirect("TeacherHome.aspx", True)
		End If
	End Sub

End Class
