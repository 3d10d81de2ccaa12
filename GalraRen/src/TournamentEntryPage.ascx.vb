Option Strict Off
Option Explicit On 

Imports System
Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Tournament entry control. Page_Load sets nothing, so the two links show whatever the
''' control's markup declares.
''' </summary>
Public Class TournamentEntryPage
    Inherits System.Web.UI.UserControl


#Region "Web Form Designer Generated Code"


    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' These fields bind by ID to controls in the .ascx file, so renaming one needs the
    ''' matching ID change there.
    ''' </summary>
    Protected WithEvents Schedule As System.Web.UI.WebControls.HyperLink
    Protected WithEvents CoachSignUp As System.Web.UI.WebControls.HyperLink

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
