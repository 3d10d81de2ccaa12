Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
''' <summary>
''' Page holding the sign-in routing for admins, schedulers, FRC users and teachers, plus a password
''' change for the single 'admin' row; each handler builds its own connection into MyConnection.
''' </summary>
Public Class changePassword1
    Inherits System.Web.UI.Page

    Protected WithEvents txtUserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents rfvUserName As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents rfvPassword As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lblMsg As System.Web.UI.WebControls.Label
    Protected WithEvents txtConfirmPass As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnchangePassword As System.Web.UI.WebControls.Button
    Protected WithEvents lblmessage As System.Web.UI.WebControls.Label
    Protected WithEvents rfvConfirmpass As System.Web.UI.WebControls.RequiredFieldValidator
    ' Opened by the login and password buttons, and closed in Page_Unload, since both may end in a
    ' Response.Redirect.
    Dim MyConnection As SqlConnection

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
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' Routes by user name: "admin" is checked against as_AdminUsers, then the scheduler and FRC
    ''' credentials from appSettings, then the teacher tables. Each success stores LoginType and
    ''' related values in Session, issues the forms-auth cookie and redirects.
    ''' </summary>
    Protected Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ObjDataReader As SqlDataReader
        Dim MySqlCommand As SqlCommand
        Dim cnstring As String
        Dim ds As New DataSet
        'Create instance of DataAdapter
        Dim da As New SqlDataAdapter
        cnstring = ConfigurationSettings.AppSettings("sConnection")

        Try
            ' The SqlConnection constructor only parses the connection string; an unreachable
            ' server fails at Open below, outside this Try.
            MyConnection = New SqlConnection(cnstring)

        Catch exp As Exception
            lblMsg.Text = "Unable to open database connection" + vbCrLf + exp.ToString
            lblMsg.ToolTip = lblMsg.Text
            lblMsg.ForeColor = Color.Red
            Exit Sub
        End Try

        'if the connection is closed then open it
        If MyConnection.State = ConnectionState.Closed Then
            MyConnection.Open()
        End If


        ' Only the routing is lower-cased: "Admin" takes this branch, but the query binds the text
        ' exactly as typed.
        Select Case txtUserName.Text.ToLower
            Case "admin"


                MySqlCommand = New SqlCommand("Select * from as_AdminUsers where  userid=@UserID AND password=@Password", MyConnection)
                MySqlCommand.Parameters.AddWithValue("@UserID", txtUserName.Text)
                MySqlCommand.Parameters.AddWithValue("@Password", txtPassword.Text)
                Dim strlogin As String
                ' ExecuteScalar yields the first column of the first row; Convert.ToString turns
                ' no row into "", which never equals the non-empty trimmed name.
                strlogin = Convert.ToString(MySqlCommand.ExecuteScalar())
                If strlogin = Trim(txtUserName.Text) Then
                    Session.Add("LoginType", "administrator")
                    ' Administrators get ClassPageID 0 because no class row is tied to them.
                    Session.Add("ClassPageID", 0)
                    FormsAuthentication.RedirectFromLoginPage(txtUserName.Text, False)
                    ' Response.Redirect ends the request, so the closing code at the end of this
                    ' method is not reached on success.
                    Response.Redirect("default.aspx")
                Else
                    lblMsg.Text = "Invalid username or password !"
                    lblMsg.ToolTip = lblMsg.Text
                    lblMsg.ForeColor = Color.Red
                End If

            Case Else
                ' Both keys must exist in appSettings, since ToString on a missing one throws
                ' before any comparison.
                Dim Sch_id As String = ConfigurationSettings.AppSettings("Schedulers_ID").ToString
                Dim Sch_pass As String = ConfigurationSettings.AppSettings("Schedulers_Pass").ToString
                ' The typed name is lowered and trimmed, so Schedulers_ID only matches if it is
                ' stored in lower case; the password is only trimmed, so it stays case sensitive.
                If txtUserName.Text.ToLower.Trim = Sch_id Then
                    If txtPassword.Text.Trim = Sch_pass Then
                        Session.Add("LoginType", "schedulers")
                        Session.Add("LoginID", Sch_id)
                        FormsAuthentication.RedirectFromLoginPage(txtUserName.Text, False)
                        Response.Redirect("../Schedulers/default.aspx")
                    Else
                        lblMsg.Text = "Invalid username or password !"
                        lblMsg.ToolTip = lblMsg.Text
                        lblMsg.ForeColor = Color.Red
                    End If
                ElseIf txtUserName.Text.ToLower.Trim = ConfigurationSettings.AppSettings("FRC_ID") AndAlso txtPassword.Text.Trim = ConfigurationSettings.AppSettings("FRC_Pass") Then
                    Session.Add("LoginType", "FRC")
                    FormsAuthentication.RedirectFromLoginPage(txtUserName.Text, False)
                    Response.Redirect("../Schedulers/RFCalendar.aspx")
                Else

                    ' The inner join means a teacher with no as_Teachers_Classes row cannot sign
                    ' in; with several classes, only the first row read supplies ClassPageID.
                    MySqlCommand = New SqlCommand("Select LoginName,ClassPageID from as_Teachers  inner join as_Teachers_Classes ON (as_Teachers.LoginName = as_Teachers_Classes.TeacherLoginName) where( LoginName=@LoginName AND Password=@Password)", MyConnection)
                    MySqlCommand.Parameters.AddWithValue("@LoginName", txtUserName.Text)
                    MySqlCommand.Parameters.AddWithValue("@Password", txtPassword.Text)

                    Dim s As String = MySqlCommand.ToString
                    If MyConnection.State = ConnectionState.Closed Then
                        'open the database connection
                        MyConnection.Open()
                    End If
                    ObjDataReader = MySqlCommand.ExecuteReader
                    Try
                        ' With no matching row, Read returns False and the Item access throws,
                        ' which the Catch reports as an invalid login.
                        ObjDataReader.Read()
                        Dim strLoginName As String

                        strLoginName = ObjDataReader.Item("LoginName").ToString
                        ' Both sides are trimmed, so trailing spaces in the stored LoginName still
                        ' match.
                        If Trim(strLoginName) = Trim(txtUserName.Text) Then
                            Session.Add("LoginType", "teacher")
                            Session.Add("ClassPageID", ObjDataReader.Item("ClassPageID"))
                            Session.Add("TeacherLoginID", strLoginName)
                            ObjDataReader.Close()
                            FormsAuthentication.RedirectFromLoginPage(txtUserName.Text, False)
                            ' The redirect ends the request by throwing ThreadAbortException,
                            ' which this Catch also sees; the abort is re-raised, so its label
                            ' text is never rendered.
                            Response.Redirect("../Teachers/default.aspx")
                        Else
                            ObjDataReader.Close()

                            lblMsg.Text = "Invalid username or password !"
                            lblMsg.ToolTip = lblMsg.Text
                            lblMsg.ForeColor = Color.Red
                        End If
                    Catch exp As Exception
                        lblMsg.Text = "Invalid username or password !"

                        lblMsg.ToolTip = lblMsg.Text
                        lblMsg.ForeColor = Color.Red
                    End Try
                End If

        End Select
        ' Reached only on failed logins, since every success has already redirected.
        If MyConnection.State = ConnectionState.Open Then
            MyConnection.Close()
        End If
        MyConnection.Close()

    End Sub

    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        ' Guards against Nothing because a request that clicked neither button never creates a
        ' connection.
        If Not MyConnection Is Nothing Then
            MyConnection.Close()
        End If
    End Sub

    ''' <summary>
    ''' Changes the password of the row whose userid is 'admin'. txtUserName's text is bound as the
    ''' old password, txtPassword as the new one and txtConfirmPass as the confirmation.
    ''' </summary>
    Private Sub btnchangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnchangePassword.Click
        Dim cmdcommand As SqlCommand
        Dim cnstring As String
        Dim ds As New DataSet
        'Create instance of DataAdapter
        Dim daid As New SqlDataAdapter
        'Retrieve the connection string
        cnstring = ConfigurationSettings.AppSettings("sConnection")
        Try
            MyConnection = New SqlConnection(cnstring)
        Catch exp As Exception
            lblMsg.Text = "Unable to open database connection" + vbCrLf + exp.ToString
            lblMsg.ToolTip = lblMsg.Text
            lblMsg.ForeColor = Color.Red
            Exit Sub
        End Try

        'if the connection is closed then open it
        If MyConnection.State = ConnectionState.Closed Then
            MyConnection.Open()
        End If

        ' The connection is already open here; leaving early relies on Page_Unload to close it.
        If txtPassword.Text <> txtConfirmPass.Text Then
            lblmessage.Text = "Password and Confirm password does not match"
            lblmessage.ForeColor = Color.Red
            Exit Sub
        Else
            cmdcommand = New SqlCommand("select userid from  as_AdminUsers  where userid = 'admin' and password=@OldPassword")
            ' The old-password value comes from txtUserName, the same box the sign-in handler
            ' reads as the user name.
            cmdcommand.Parameters.AddWithValue("@OldPassword", txtUserName.Text)
            cmdcommand.Connection = MyConnection
            Dim strResult As String
            ' ExecuteScalar returns Nothing when no row matches the old password, which selects
            ' the error branch.
            strResult = cmdcommand.ExecuteScalar
            If strResult Is Nothing Then
                lblmessage.Text = "Old Password is incorrect"
                lblmessage.ForeColor = Color.Red
            Else
                Dim inserresult As Int16
                Dim strinsert As String
                ' Repeating the old password in the WHERE clause means the update touches no row
                ' if the password changed after the check above.
                strinsert = "update as_AdminUsers set password = @NewPassword where userid = 'admin' and password=@OldPassword"
                cmdcommand = New SqlCommand(strinsert)
                cmdcommand.Parameters.AddWithValue("@NewPassword", txtPassword.Text)
                cmdcommand.Parameters.AddWithValue("@OldPassword", txtUserName.Text)
                cmdcommand.Connection = MyConnection
                inserresult = cmdcommand.ExecuteNonQuery
                If inserresult <> 0 Then
                    lblmessage.Text = "Password is successfully changed."
                    ' The redirect ends the request, so the success text set above is never shown.
                    Response.Redirect("default.aspx")
                Else
                    lblmessage.Text = "Password is not changed"
                    lblmessage.ForeColor = Color.Red
                End If
            End If
        End If
    End Sub
End Class
