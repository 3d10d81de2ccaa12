' Collects an alumni registration, validates it, stores it in as_AlumniForm and emails a short
' notice to an admin address read from the database. The host page learns the outcome only through
' the AlumniError and AlumniAdded events, while the control shows its own error labels. Validation
' in btnSave_Click stops at the first failing field and raises AlumniError once. A database
' exception also raises AlumniError and closes the connection. A mail failure is only traced, and
' AlumniAdded is still raised.
Imports System.Web.UI
MustInherit Public Class AlumniForm
    Inherits System.Web.UI.UserControl


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Alumni Errors "
    ''' <summary>
    ''' Raised once per failed save, for any validation stop or database exception; it carries no
    ''' detail, so the visible error label is the only sign of which check failed.
    ''' </summary>
    Public Event AlumniError()
    ''' <summary>
    ''' Raised only after the insert succeeded and the notice was sent, skipped or failed.
    ''' </summary>
    Public Event AlumniAdded()
#End Region
    ''' <summary>
    ''' Bound to the controls with the same IDs in the control's markup; the insert parameters show
    ''' that the P prefix marks the permanent address and the C prefix the current address.
    ''' </summary>
    Protected WithEvents txtLName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblLastNameError As System.Web.UI.WebControls.Label
    Protected WithEvents txtFName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblFirstNameError As System.Web.UI.WebControls.Label
    Protected WithEvents txtMaidenName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtGraduationYear As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblGraduationYearError As System.Web.UI.WebControls.Label
    Protected WithEvents txtPhone_Code As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPhoneError As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmailError As System.Web.UI.WebControls.Label
    Protected WithEvents txtPAddress1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPAddress2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPState As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPCountry As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCAddress1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCAddress2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCState As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCCountry As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtComment As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents txtPZipcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCZipcode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtHighSchool As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblHighSchoolError As System.Web.UI.WebControls.Label
    Protected WithEvents txtGraduationCollege As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Despite the missing Error suffix, this is the error label for txtGraduationCollege.
    ''' </summary>
    Protected WithEvents lblGraduationCollege As System.Web.UI.WebControls.Label
    Protected WithEvents chkSameasPermanent As System.Web.UI.WebControls.CheckBox

    ''' <summary>
    ''' The onclick value returns the result of a client function, same_as_permanent_address, which
    ''' the page's script must define; if it returns false, the browser cancels the checkbox click.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        chkSameasPermanent.Attributes.Add("onclick", "return same_as_permanent_address();")
    End Sub

    ''' <summary>
    ''' Checks run top to bottom and stop at the first failure, so at most one label is newly shown
    ''' per click. Labels for earlier fields that now pass are hidden, but labels for later fields
    ''' keep the visibility they had before this click.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If txtLName.Text.Trim.Length <= 0 Then
            lblLastNameError.Visible = True
            RaiseEvent AlumniError()
            Exit Sub
        End If
        lblLastNameError.Visible = False

        If txtFName.Text.Trim.Length <= 0 Then
            lblFirstNameError.Visible = True
            RaiseEvent AlumniError()
            Exit Sub
        End If
        lblFirstNameError.Visible = False

        ' Val reads only leading numeric text, so "1998abc" gives 1998 and passes, "abc" gives 0
        ' and fails, and "-5" fails; CInt then rounds, so "2.6" becomes 3.
        If txtGraduationYear.Text.Trim.Length <= 0 OrElse CInt(Val(txtGraduationYear.Text)) <= 0 Then
            lblGraduationYearError.Visible = True
            RaiseEvent AlumniError()
            Exit Sub
        End If
        lblGraduationYearError.Visible = False

        ' Both phone parts share lblPhoneError, so the label does not say which part is empty.
        If txtPhone_Code.Text.Trim.Length <= 0 Then
            lblPhoneError.Visible = True
            RaiseEvent AlumniError()
            Exit Sub
        End If

        If txtPhone.Text.Trim.Length <= 0 Then
            lblPhoneError.Visible = True
            RaiseEvent AlumniError()
            Exit Sub
        End If

        ' Both earlier checks exited on an empty part, so this condition always holds here and the
        ' shared label is hidden.
        If txtPhone_Code.Text.Trim.Length > 0 And txtPhone.Text.Trim.Length > 0 Then
            lblPhoneError.Visible = False
        End If

        If txtEmail.Text.Trim.Length <= 0 Then
            lblEmailError.Visible = True
            RaiseEvent AlumniError()
            Exit Sub
        End If
        lblEmailError.Visible = False

        Dim lid, iIndex As Integer
        Dim oCommand As SqlClient.SqlCommand
        Dim oConnection As SqlClient.SqlConnection
        ' Reused as the catch variable by both Try blocks below.
        Dim _Error As Exception
        Dim rgtestemail As New System.Text.RegularExpressions.Regex("^[\w\-\.']+@[a-zA-Z0-9\-]+(\.[a-zA-Z0-9\-]+)*?\.[a-zA-Z]{2,}$")
        Dim strEmail As String

        If rgtestemail.IsMatch(txtEmail.Text.Trim) = False Then
            ' The same label serves for an empty and a malformed address; this replaces its text
            ' from the markup so the malformed case shows its own message.
            lblEmailError.Text = "Invalid email address was entered"
            lblEmailError.Visible = True
            RaiseEvent AlumniError()
            Exit Sub
        End If
        If txtHighSchool.Text.Trim.Length <= 0 Then
            lblHighSchoolError.Visible = True
            RaiseEvent AlumniError()
            Exit Sub
        Else
            lblHighSchoolError.Visible = False
        End If
        If txtGraduationCollege.Text.Trim.Length <= 0 Then
            lblGraduationCollege.Visible = True
            RaiseEvent AlumniError()
            Exit Sub
        Else
            lblGraduationCollege.Visible = False
        End If

        oCommand = New SqlClient.SqlCommand
        ' The connection string comes from the sConnection appSettings key, and the connection is
        ' opened only inside the Try below.
        oConnection = New SqlClient.SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
        Dim strAdminEmail As String

        Try
            With oCommand
                ' The insert and the trailing Select @@identity run as one batch, and
                ' ExecuteScalar returns the new row's identity from that select.
                .CommandText = "Insert into as_AlumniForm (LastName,FirstName,MaidenName,YearGraduated,PermAddress1,PermAddress2,PermCity,PermState,PermZipcode,PermCountry,CurrentAddress1,CurrentAddress2,CurrentCity,CurrentState,CurrentZipcode,CurrentCountry,Email,PhoneExt,PhoneNo,Comments,PostDate,IP,HighSchool,GraduationCollege)" & vbTab & "Values(@LastName,@FirstName,@MaidenName,@YearGraduated,@PAddress1,@PAddress2,@PCity,@PState,@PZipcode,@PCountry,@CAddress1,@CAddress2,@CCity,@CState,@CZipcode,@CCountry,@Email,@PhoneExt,@PhoneNo,@Comments,@PostDate,@IP,@HighSchool,@GCollege); Select @@identity;"
                .Parameters.Add("@FirstName", SqlDbType.VarChar, 255)
                .Parameters("@FirstName").Value = txtFName.Text
                .Parameters.Add("@LastName", SqlDbType.VarChar, 255)
                .Parameters("@LastName").Value = txtLName.Text
                .Parameters.Add("@MaidenName", SqlDbType.VarChar, 255)
                .Parameters("@MaidenName").Value = txtMaidenName.Text
                .Parameters.Add("@YearGraduated", SqlDbType.Int, 4)
                .Parameters("@YearGraduated").Value = CInt(txtGraduationYear.Text)
                .Parameters.Add("@PAddress1", SqlDbType.VarChar, 255)
                .Parameters("@PAddress1").Value = txtPAddress1.Text
                .Parameters.Add("@PAddress2", SqlDbType.VarChar, 255)
                .Parameters("@PAddress2").Value = txtPAddress2.Text
                .Parameters.Add("@PCity", SqlDbType.VarChar, 50)
                .Parameters("@PCity").Value = txtPCity.Text
                .Parameters.Add("@PState", SqlDbType.VarChar, 50)
                .Parameters("@PState").Value = txtPState.Text
                .Parameters.Add("@PZipcode", SqlDbType.VarChar, 10)
                .Parameters("@PZipcode").Value = txtPZipcode.Text
                .Parameters.Add("@PCountry", SqlDbType.VarChar, 50)
                .Parameters("@PCountry").Value = txtPCountry.Text
                .Parameters.Add("@CAddress1", SqlDbType.VarChar, 255)
                .Parameters("@CAddress1").Value = txtCAddress1.Text
                .Parameters.Add("@CAddress2", SqlDbType.VarChar, 255)
                .Parameters("@CAddress2").Value = txtCAddress2.Text
                .Parameters.Add("@CCity", SqlDbType.VarChar, 50)
                .Parameters("@CCity").Value = txtCCity.Text
                .Parameters.Add("@CState", SqlDbType.VarChar, 50)
                .Parameters("@CState").Value = txtCState.Text
                .Parameters.Add("@CZipcode", SqlDbType.VarChar, 10)
                .Parameters("@CZipcode").Value = txtCZipcode.Text
                .Parameters.Add("@CCountry", SqlDbType.VarChar, 50)
                .Parameters("@CCountry").Value = txtCCountry.Text
                .Parameters.Add("@PhoneExt", SqlDbType.VarChar, 3)
                .Parameters("@PhoneExt").Value = txtPhone_Code.Text
                .Parameters.Add("@PhoneNo", SqlDbType.VarChar, 25)
                .Parameters("@PhoneNo").Value = txtPhone.Text
                .Parameters.Add("@Email", SqlDbType.VarChar, 255)
                .Parameters("@Email").Value = txtEmail.Text
                .Parameters.Add("@Comments", SqlDbType.Text)
                .Parameters("@Comments").Value = txtComment.Text
                .Parameters.Add("@PostDate", SqlDbType.DateTime)
                ' Server local time, not the client's.
                .Parameters("@PostDate").Value = System.DateTime.Now
                .Parameters.Add("@IP", SqlDbType.VarChar, 20)
                ' The client address as the server sees it, stored in a 20-character column.
                .Parameters("@IP").Value = Request.ServerVariables("REMOTE_ADDR")
                .Parameters.Add("@HighSchool", SqlDbType.NVarChar, 100)
                .Parameters("@HighSchool").Value = txtHighSchool.Text
                .Parameters.Add("@GCollege", SqlDbType.NVarChar, 100)
                .Parameters("@GCollege").Value = txtGraduationCollege.Text
                .Connection = oConnection
                .CommandType = CommandType.Text
                ' Opened only when closed; the admin lookup below reuses this same open
                ' connection.
                If oConnection.State = ConnectionState.Closed Then oConnection.Open()
                lid = .ExecuteScalar

            End With

            ' If no admin row matches, ExecuteScalar returns Nothing, and the check after the Try
            ' treats that as no recipient.
            Dim oCommand1 As New SqlClient.SqlCommand
            With oCommand1
                .Parameters.Clear()
                .CommandText = "Select AlumniEmails from as_AdminUsers where userid='admin'"
                .CommandType = CommandType.Text
                If oConnection.State = ConnectionState.Closed Then oConnection.Open()
                .Connection = oConnection
                strAdminEmail = .ExecuteScalar
            End With
        Catch _Error
            ' Any exception from either query lands here, even after the insert has stored the
            ' row, so AlumniAdded is not raised in that case.
            RaiseEvent AlumniError()
            If oConnection.State = ConnectionState.Open Then oConnection.Close()
            Exit Sub
        End Try

        ' An empty or missing admin address skips the mail, and the method still goes on to raise
        ' AlumniAdded.
        If Not strAdminEmail Is Nothing AndAlso strAdminEmail.Trim.Length > 0 Then
            Try
                Dim objMail As New System.Web.Mail.MailMessage
                With objMail
                    .Subject = "Alumni Form Notification"
                    .BodyFormat = Web.Mail.MailFormat.Html
                    ' The display name is followed by the address from the FROM_EMAIL setting in
                    ' angle brackets.
                    .From = "Alumni Form Notification <" & System.Configuration.ConfigurationSettings.AppSettings("FROM_EMAIL") & ">"
                    .To = strAdminEmail
                    .Priority = Web.Mail.MailPriority.High
                    ' The names are HTML-encoded so any markup typed into them shows as text in
                    ' the HTML body; Date.Now is formatted by the current culture.
                    .Body = "<HTML><Body><p><font face='verdana,arial' size=2>A new alumni form has been filled by <B>" & Server.HtmlEncode(txtFName.Text) & " " & Server.HtmlEncode(txtLName.Text) & "</b><BR><BR>Dated: " & Date.Now & "<BR><BR><BR>**Do not reply to this email</Body></HTML>"
                End With

                ' SmtpServer is a shared setting, so it is set from SMTP_SERVER on every send,
                ' just before the message goes out.
                System.Web.Mail.SmtpMail.SmtpServer = System.Configuration.ConfigurationSettings.AppSettings("SMTP_SERVER")
                System.Web.Mail.SmtpMail.Send(objMail)
            Catch _Error
                ' On a mail failure the row is already saved, so the host is still told of
                ' the addition, and the exception text goes only to the trace output.
                System.Diagnostics.Trace.WriteLine(_Error.ToString)
            End Try
        End If

        RaiseEvent AlumniAdded()
        ' The connection is closed only after the AlumniAdded handlers have run, so it is still
        ' open while they execute.
        If oConnection.State = ConnectionState.Open Then oConnection.Close()
    End Sub

End Class
