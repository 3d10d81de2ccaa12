' Takes a picnic reservation from a user control's form, checks its fields, stores it as one row
' in a SQL Server table and emails a notice to an address read from the admin user's record. The
' save button's handler runs the checks in a fixed order. At the first failure it shows the
' matching error label, raises PicnicError and stops. Only after every check passes does it insert
' the row and read the notice address, both over one connection. A database failure raises
' PicnicError, but a mail failure is ignored, so the host page learns the outcome only through the
' two events.
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Drawing.Image
Imports System.Web.Mail
Imports System.Configuration

Public MustInherit Class PicnicForm
    Inherits System.Web.UI.UserControl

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

    Protected WithEvents txtLName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblLastNameError As System.Web.UI.WebControls.Label
    Protected WithEvents txtGraduationYear As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblGraduationYearError As System.Web.UI.WebControls.Label
    Protected WithEvents txtPhone_Code As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPhoneError As System.Web.UI.WebControls.Label
    Protected WithEvents txtComment As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMaidName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblNumberAttending As System.Web.UI.WebControls.Label
    Protected WithEvents txtPosition As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPosYears As System.Web.UI.WebControls.TextBox
    Protected WithEvents rblAlumns As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents rblFormer As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents lblPositionError As System.Web.UI.WebControls.Label
    Protected WithEvents lblPosYearsError As System.Web.UI.WebControls.Label
    Protected WithEvents txtNoAttendingAdult As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNoAttendingChild As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Raised after the row is stored and the notice address read, whether or not the email is
    ''' sent; handlers receive no arguments.
    ''' </summary>
    Public Event PicnicAdded()
    ''' <summary>
    ''' Raised for every validation failure and for any exception during the insert or address
    ''' lookup.
    ''' </summary>
    Public Event PicnicError()

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'This is where to put any user code to initialize the page
    End Sub

    ''' <summary>
    ''' Validates, saves and notifies in that order. Each check exits on its first failure, so the
    ''' labels of later checks keep whatever visibility they already had.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Receives the identity value the insert batch selects back.
        Dim Attending As Integer

        ' Whitespace-only input counts as empty because of Trim.
        If (Me.txtLName.Text.Trim.Length <= 0) Then
            Me.lblLastNameError.Visible = True
            RaiseEvent PicnicError()
            Exit Sub
        Else
            Me.lblLastNameError.Visible = False
        End If

        ' Val reads the leading number and yields 0 for non-numeric text, so "3 adults" counts as
        ' 3, while "abc" or "0" is rejected here.
        If (Me.txtNoAttendingAdult.Text.Trim.Length <= 0) OrElse (CInt(Val(Me.txtNoAttendingAdult.Text)) <= 0) Then
            Me.lblNumberAttending.Visible = True
            RaiseEvent PicnicError()
            Exit Sub
        Else
            Me.lblNumberAttending.Visible = False
        End If

        ' Shares lblNumberAttending with the adult count, so a negative child count shows the same
        ' message.
        If (Me.txtNoAttendingChild.Text.Trim.Length <= 0) OrElse (CInt(Val(Me.txtNoAttendingChild.Text)) < 0) Then
            Me.lblNumberAttending.Visible = True
            RaiseEvent PicnicError()
            Exit Sub
        Else
            Me.lblNumberAttending.Visible = False
        End If

        ' The area code and the number are checked separately but share one error label.
        If (Me.txtPhone_Code.Text.Trim.Length <= 0) Then
            Me.lblPhoneError.Visible = True
            RaiseEvent PicnicError()
            Exit Sub
        End If


        If (Me.txtPhone.Text.Trim.Length <= 0) Then
            Me.lblPhoneError.Visible = True
            RaiseEvent PicnicError()
            Exit Sub
        End If

        ' Reached only when both parts are filled, so the phone error label is cleared here.
        If (Me.txtPhone_Code.Text.Trim.Length > 0) And (Me.txtPhone.Text.Trim.Length > 0) Then
            Me.lblPhoneError.Visible = False
        End If

        ' The graduation year is required only when the alumnus answer's value is exactly "YES";
        ' otherwise its error label is simply hidden.
        If CType(Me.rblAlumns.SelectedItem.Value, String) = "YES" Then
            If (Me.txtGraduationYear.Text.Trim.Length <= 0) OrElse (CInt(Val(Me.txtGraduationYear.Text)) <= 0) Then
                Me.lblGraduationYearError.Visible = True
                RaiseEvent PicnicError()
                Exit Sub
            Else
                Me.lblGraduationYearError.Visible = False
            End If
        Else
            Me.lblGraduationYearError.Visible = False
        End If

        ' Position and years of service are required only for a "YES" former answer; both labels
        ' are cleared otherwise.
        If CType(Me.rblFormer.SelectedItem.Value, String) = "YES" Then
            If (Me.txtPosition.Text.Trim.Length <= 0) Then
                Me.lblPositionError.Visible = True
                RaiseEvent PicnicError()
                Exit Sub
            Else
                Me.lblPositionError.Visible = False
            End If

            If (Me.txtPosYears.Text.Trim.Length <= 0) Then
                Me.lblPosYearsError.Visible = True
                RaiseEvent PicnicError()
                Exit Sub
            Else
                Me.lblPosYearsError.Visible = False
            End If
        Else
            Me.lblPositionError.Visible = False
            Me.lblPosYearsError.Visible = False
        End If

        Dim myCommand As New SqlClient.SqlCommand
        ' The connection string comes from the "sConnection" app setting.
        Dim myConnection As New SqlClient.SqlConnection(ConfigurationSettings.AppSettings("sConnection"))
        Dim Email As String
        Dim myCommand1 As SqlCommand

        Try
            With myCommand

                ' One batch inserts the row and then selects @@identity, so ExecuteScalar returns
                ' the new row's identity.
                .CommandText = "Insert into as_PicnicForm (LastName,AttendingsAdult,AttendingsChildren," & _
                               "PhoneExt,Phone,Alumnus,GraduateYear,MaidenName,Former,FormerPosition,FormerYears,Comments,IP)" & _
                               "	Values(@LastName,@AttendingsAdult,@AttendingsChildren,@PhoneExt,@PhoneNo,@Alumnus,@YearGraduated," & _
                               "@MaidenName,@Former,@FormerPosition,@FormerYears,@Comments,@IP); Select @@identity;"
                .Parameters.Add("@LastName", SqlDbType.NVarChar, 255)
                .Parameters("@LastName").Value = Me.txtLName.Text
                .Parameters.Add("@AttendingsAdult", SqlDbType.Int, 4)
                .Parameters("@AttendingsAdult").Value = CInt(Val(Me.txtNoAttendingAdult.Text))
                .Parameters.Add("@AttendingsChildren", SqlDbType.Int, 4)
                .Parameters("@AttendingsChildren").Value = CInt(Val(Me.txtNoAttendingChild.Text))
                .Parameters.Add("@PhoneExt", SqlDbType.NVarChar, 3)
                .Parameters("@PhoneExt").Value = Me.txtPhone_Code.Text
                .Parameters.Add("@PhoneNo", SqlDbType.NVarChar, 25)
                .Parameters("@PhoneNo").Value = Me.txtPhone.Text
                .Parameters.Add("@Alumnus", SqlDbType.Bit)
                ' IIf maps the "YES" answer to 1 and anything else to 0 for the bit column.
                .Parameters("@Alumnus").Value = IIf(CType(Me.rblAlumns.SelectedItem.Value, String) = "YES", 1, 0)
                .Parameters.Add("@YearGraduated", SqlDbType.Int, 4)
                ' A blank year is stored as NULL. A filled year is converted with CInt rather than
                ' Val, so text such as "abc" throws and ends in the Catch below.
                If Me.txtGraduationYear.Text.Trim.Length > 0 Then
                    .Parameters("@YearGraduated").Value = CInt(Me.txtGraduationYear.Text)
                Else
                    .Parameters("@YearGraduated").Value = DBNull.Value
                End If
                .Parameters.Add("@MaidenName", SqlDbType.NVarChar, 255)
                .Parameters("@MaidenName").Value = Me.txtMaidName.Text
                .Parameters.Add("@Former", SqlDbType.Bit)
                .Parameters("@Former").Value = IIf(CType(Me.rblFormer.SelectedItem.Value, String) = "YES", 1, 0)
                .Parameters.Add("@FormerPosition", SqlDbType.NVarChar, 255)
                .Parameters("@FormerPosition").Value = Me.txtPosition.Text
                .Parameters.Add("@FormerYears", SqlDbType.NVarChar, 10)
                .Parameters("@FormerYears").Value = Me.txtPosYears.Text
                .Parameters.Add("@Comments", SqlDbType.NText)
                .Parameters("@Comments").Value = Me.txtComment.Text
                .Parameters.Add("@IP", SqlDbType.NVarChar, 20)
                ' Stores the client's address as reported by the server variable REMOTE_ADDR.
                .Parameters("@IP").Value = Request.ServerVariables("REMOTE_ADDR")
                .Connection = myConnection
                .CommandType = CommandType.Text
                ' State 0 is ConnectionState.Closed; the connection is opened only if it is not
                ' already open.
                If myConnection.State = 0 Then
                    myConnection.Open()
                End If
                ' ExecuteScalar returns the first column of the first row, which is the identity
                ' selected by the batch.
                Attending = CType(myCommand.ExecuteScalar, Integer)
            End With

            ' A second command reuses the same open connection to read the admin user's notice
            ' address.
            myCommand1 = New SqlCommand
            With myCommand1
                .Parameters.Clear()
                .CommandText = "Select PicnicEmails from as_AdminUsers where userid='admin'"
                .CommandType = CommandType.Text
                If myConnection.State = 0 Then
                    myConnection.Open()
                End If
                .Connection = myConnection
                ' Email stays Nothing when no admin row is found, which the check below treats as
                ' "send nothing".
                Email = CStr(.ExecuteScalar())
            End With
        Catch ex As Exception
            ' The connection is closed before reporting failure, because the method exits here and
            ' skips the close at its end.
            myConnection.Close()
            RaiseEvent PicnicError()
            Exit Sub
        End Try

        ' Mail is sent only when a non-blank address was found.
        If Not Email Is Nothing AndAlso Email.Trim.Length > 0 Then
            Try
                Dim myMail As New MailMessage()
                With myMail
                    .BodyFormat = System.Web.Mail.MailFormat.Html
                    .Subject = "Picnic Reservation Form Notification"
                    ' The sender address comes from the "FROM_EMAIL" app setting.
                    .From = "Picnic Reservation Form Notification <" & ConfigurationSettings.AppSettings.Item("FROM_EMAIL") & ">"
                    .To = Email
                    .Priority = System.Web.Mail.MailPriority.High
                    ' The user's text is HTML-encoded before being placed in the HTML body; the
                    ' date is the server's local time.
                    .Body = "<HTML><Body><p><font face='verdana,arial' size=2>A new picnic reservation form has been filled by <B>" & Server.HtmlEncode(Me.txtLName.Text) & " " & Server.HtmlEncode(Me.txtLName.Text) & "</b><BR><BR>Dated: " & Date.Now & "<BR><BR><BR>**Do not reply to this email</Body></HTML>"
                End With
                ' The SMTP server is taken from the "SMTP_SERVER" app setting for each send.
                SmtpMail.SmtpServer = ConfigurationSettings.AppSettings.Item("SMTP_SERVER")
                ' Any send exception is swallowed, so a mail problem never turns a stored
                ' reservation into an error.
                SmtpMail.Send(myMail)
            Catch ex As Exception

            End Try
        End If

        ' Success is raised before the connection is closed.
        RaiseEvent PicnicAdded()

        ' State 1 is ConnectionState.Open.
        If myConnection.State = 1 Then
            myConnection.Close()
        End If
    End Sub
End Class
