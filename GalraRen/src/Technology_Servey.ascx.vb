' Saves a technology survey from this user control: a first and last name, the chosen option for
' each of four questions, and a free-text recommendation. When the post button is clicked, one row
' is inserted with the answers, the client address and the server time. The same open connection
' then reads the admin's notification address, and if one is found an HTML email is sent. The host
' page learns the outcome only through two events. ServeyError is raised when the insert or the
' address lookup throws, and ServeyAdded is raised otherwise.
Option Strict Off
Option Explicit On 

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.text
Imports System.Web.Mail
Imports System.configuration
Imports System.web.UI
Imports System.web.UI.WebControls
Imports System.Web.UI.WebControls.Image


Public Class Technology_Servey
    Inherits System.Web.UI.UserControl


#Region "Events"

    ''' <summary>
    ''' Raised last in a successful click, after the insert and the address lookup have both worked,
    ''' whether or not the notification mail was actually sent.
    ''' </summary>
    Public Event ServeyAdded()
    ''' <summary>
    ''' Raised instead of ServeyAdded when anything in the insert or the lookup throws, including a
    ''' question left unanswered; the handler then returns without sending mail.
    ''' </summary>
    Public Event ServeyError()

#End Region

#Region "Controls"

    Protected WithEvents txtFirstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLastName As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Each question has four options, named question digit then option digit. The click handler
    ''' saves the Text caption of the checked option, so the caption wording is what ends up in the
    ''' database.
    ''' </summary>
    Protected WithEvents rdbQ11 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ12 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ13 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ14 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ21 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ22 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ23 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ24 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ31 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ32 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ33 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ34 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ41 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ42 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ43 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdbQ44 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtrecomendation As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnPostServey As System.Web.UI.WebControls.Button

#End Region

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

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


    ''' <summary>
    ''' Runs the whole submission in one pass: pick the answers, insert, look up the recipient,
    ''' notify, close the connection and raise an event. Both commands share one SqlConnection built
    ''' from the sConnection app setting.
    ''' </summary>
    Private Sub btnPostServey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPostServey.Click
        Dim i As Integer
        Dim cmd As New SqlCommand()
        Dim Connection As New SqlConnection(ConfigurationSettings.AppSettings("sConnection"))
        Dim popupMailAddress As String
        Dim rdbAnswer1 As RadioButton
        ' Takes the first checked option in the group. If none is checked, rdbAnswer1 stays
        ' Nothing, so reading its Text inside the Try below throws and the outcome is ServeyError.
        If rdbQ11.Checked Then
            rdbAnswer1 = rdbQ11
        ElseIf rdbQ12.Checked Then
            rdbAnswer1 = rdbQ12
        ElseIf rdbQ13.Checked Then
            rdbAnswer1 = rdbQ13
        ElseIf rdbQ14.Checked Then
            rdbAnswer1 = rdbQ14
        End If
        Dim rdbAnswer2 As RadioButton
        If rdbQ21.Checked Then
            rdbAnswer2 = rdbQ21
        ElseIf rdbQ22.Checked Then
            rdbAnswer2 = rdbQ22
        ElseIf rdbQ23.Checked Then
            rdbAnswer2 = rdbQ23
        ElseIf rdbQ24.Checked Then
            rdbAnswer2 = rdbQ24
        End If

        Dim rdbAnswer3 As RadioButton
        If rdbQ31.Checked Then
            rdbAnswer3 = rdbQ31
        ElseIf rdbQ32.Checked Then
            rdbAnswer3 = rdbQ32
        ElseIf rdbQ33.Checked Then
            rdbAnswer3 = rdbQ33
        ElseIf rdbQ34.Checked Then
            rdbAnswer3 = rdbQ34
        End If
        Dim rdbAnswer4 As RadioButton
        If rdbQ41.Checked Then
            rdbAnswer4 = rdbQ41
        ElseIf rdbQ42.Checked Then
            rdbAnswer4 = rdbQ42
        ElseIf rdbQ43.Checked Then
            rdbAnswer4 = rdbQ43
        ElseIf rdbQ44.Checked Then
            rdbAnswer4 = rdbQ44
        End If
        Try
            'Inserting data into database
            With cmd
                ' The two halves of the statement are joined by a tab, which SQL Server treats as
                ' plain whitespace.
                .CommandText = "Insert into as_Technology_Servey (FirstName,LastName,Question1,Question2,Question3,Question4,Question5,IP,PostDate)" & vbTab & _
                                "Values(@firstName,@LastName,@Question1,@Question2,@Question3,@Question4,@Question5,@IP,@PostDate);"
                .Parameters.Add("@firstName", SqlDbType.VarChar, 2048)
                .Parameters("@firstName").Value = txtFirstName.Text
                .Parameters.Add("@LastName", SqlDbType.VarChar, 2048)
                .Parameters("@LastName").Value = txtLastName.Text
                .Parameters.Add("@Question1", SqlDbType.VarChar, 50)
                .Parameters("@Question1").Value = rdbAnswer1.Text
                .Parameters.Add("@Question2", SqlDbType.VarChar, 50)
                .Parameters("@Question2").Value = rdbAnswer2.Text
                .Parameters.Add("@Question3", SqlDbType.VarChar, 50)
                .Parameters("@Question3").Value = rdbAnswer3.Text
                .Parameters.Add("@Question4", SqlDbType.VarChar, 50)
                .Parameters("@Question4").Value = rdbAnswer4.Text
                .Parameters.Add("@Question5", SqlDbType.VarChar, 200)
                Dim sRecomm As String
                sRecomm = txtrecomendation.Text
                ' Double quotes are swapped for single quotes before the length is measured, so
                ' the swap never changes the count.
                sRecomm = sRecomm.Replace("""", "'")
                Dim ilen As Integer = sRecomm.Length
                ' Trims the text to the 200-character parameter size; for example, a 250-character
                ' recommendation keeps characters 0 to 199 and drops the last 50.
                If (ilen > 200) Then
                    sRecomm = sRecomm.Substring(0, 200)
                End If
                .Parameters("@Question5").Value = sRecomm
                .Parameters.Add("@IP", SqlDbType.VarChar, 20)
                .Parameters("@IP").Value = Request.ServerVariables("REMOTE_ADDR")
                .Parameters.Add("@PostDate", SqlDbType.DateTime, 8)
                ' Server local time, not UTC.
                .Parameters("@PostDate").Value = DateTime.Now
                .Connection = Connection
                .CommandType = CommandType.Text
                ' The connection is opened here and stays open for the mail-address query below.
                If Connection.State = ConnectionState.Closed Then Connection.Open()
                ' A failed insert is thrown on to the outer Catch, which raises ServeyError.
                Try
                    ' The insert returns no result set, so ExecuteScalar yields Nothing, which
                    ' CType turns into 0.
                    i = CType(.ExecuteScalar(), Integer)
                Catch Exp As Exception
                    Throw
                End Try
            End With

            ' A second command on the same open connection; Clear on its fresh parameter
            ' collection has nothing to remove.
            Dim cmdMail As New SqlCommand
            With cmdMail
                .Parameters.Clear()
                ' If no row has userid 'admin', ExecuteScalar returns Nothing and the mail step
                ' below is skipped.
                .CommandText = "Select ServeyEmails from as_AdminUsers where userid='admin'"
                .CommandType = CommandType.Text
                If Connection.State = ConnectionState.Closed Then
                    Connection.Open()
                End If
                .Connection = Connection
                popupMailAddress = CType(.ExecuteScalar, String)
            End With
        Catch ex As Exception
            Trace.Warn("btnPostServey_Click", "The survey could not be saved.", ex)
            ' Closes only when the failure came after Open; a failure before that point leaves the
            ' connection closed already.
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
            RaiseEvent ServeyError()
            Exit Sub
        End Try

        ' Mail goes out only when a non-blank address was read; an empty or whitespace value skips
        ' straight to closing the connection.
        If Not popupMailAddress Is Nothing AndAlso popupMailAddress.Trim.Length > 0 Then
            ' Any failure while building or sending the mail is swallowed, so ServeyAdded is still
            ' raised.
            Try
                Dim newMail As New MailMessage
                With newMail
                    .Subject = "Technology Survey Notification"
                    .BodyFormat = MailFormat.Html
                    ' The sender address comes from the FROM_EMAIL app setting, with a fixed
                    ' display name in front of it.
                    .From = "Technology Survey Notification <" & ConfigurationSettings.AppSettings("FROM_EMAIL") & ">"
                    .To = popupMailAddress
                    .Priority = MailPriority.High
                    ' The names are HTML-encoded because the body is sent as HTML; the date is the
                    ' server's current time, formatted by the current culture.
                    .Body = "<HTML><Body><p><font face='verdana,arial' size=2>" & _
                                    "A new survey form has been filled by <B>" & Server.HtmlEncode(txtFirstName.Text) & " " & Server.HtmlEncode(txtLastName.Text) & "</b>" & _
                                    "<BR><BR>Dated: " & CStr(Date.Now) & "<BR><BR><BR>**Do not reply to this email</Body></HTML>"
                End With
                ' The SMTP host is read from the SMTP_SERVER setting on every send and assigned to
                ' the shared static SmtpMail.
                SmtpMail.SmtpServer = ConfigurationSettings.AppSettings("SMTP_SERVER")
                SmtpMail.Send(newMail)
            Catch ex As Exception
            End Try
        End If

        ' Reached on success whether or not mail was sent, so the connection is released before
        ' the host is told.
        If Connection.State = ConnectionState.Open Then
            Connection.Close()
        End If
        RaiseEvent ServeyAdded()
    End Sub 'btnPostServey_Click

End Class 'Technology_Servey
