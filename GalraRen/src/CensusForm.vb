' Collects a census entry in a web user control and saves it to SQL Server when the save button is
' clicked. The click handler first requires a last name, then inserts one as_Census row holding
' two sets of person fields (suffixes 1 and 2) and reads back that row's new identity. Over the
' same connection it inserts up to five as_Children rows keyed by that identity, then reads the
' notification address stored for the 'admin' user. After a successful save it tries to email an
' HTML notice and then raises CensusAdded, while a blank last name or any database exception
' raises CensusError instead.
Imports System.Web.Mail
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Configuration
''' <summary>
''' MustInherit because the control's markup class derives from it, and ASP.NET binds each Protected
''' WithEvents field below to the markup control with the same ID.
''' </summary>
Public MustInherit Class CensusForm
    Inherits System.Web.UI.UserControl

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents txtFName1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddress1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhone1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmployment1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmail1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTalent1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents rblGraduate1 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents txtYrGraduate1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMarital1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFName2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMaidenName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAddress2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhone2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmployment2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmail2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTalent2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents rblGraduate2 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents txtYrGraduate2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMarital2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents txtChild1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSchool1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChild2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents txtSchool2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChild3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSchool3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChild4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSchool4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChild5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSchool5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLName As System.Web.UI.WebControls.TextBox
    Protected WithEvents rblRemove As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents txtJobTitle1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtJobTitle2 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Raised when the last name is blank or when any step of the database save throws, so the
    ''' hosting page can react without inspecting the control.
    ''' </summary>
    Public Event CensusError()
    ''' <summary>
    ''' Raised only after every database step has succeeded, whether or not the notification email
    ''' is sent.
    ''' </summary>
    Public Event CensusAdded()
    Protected WithEvents txtReason As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkLeftParish As System.Web.UI.WebControls.CheckBox

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' The order of steps matters: validate, insert the census row, insert the children using its
    ''' identity, look up the recipient, then notify. Each database step needs the one before it to
    ''' have succeeded.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Last name is the only required field, and a value made only of spaces counts as empty.
        ' Nothing is written to the database in that case.
        If txtLName.Text.Trim().Length <= 0 Then
            lblError.Visible = True
            RaiseEvent CensusError()
            Return
        End If
        lblError.Visible = False


        Dim CensusID As Integer
        Dim cmdCensus As New SqlCommand
        Dim cmdChildren As New SqlCommand

        ' One connection, read from the appSettings key "sConnection", is shared by all three
        ' commands. It is opened before the first execute and left open until the lookup finishes.
        Dim conNews As New SqlConnection(ConfigurationSettings.AppSettings("sConnection"))

        Dim sToEmail As String

        Try
            With cmdCensus
                ' The INSERT and the SELECT of @@identity run as one batch, so ExecuteScalar
                ' returns the key of the census row just inserted. That key is stored in CensusID
                ' and links the child rows.
                .CommandText = "Insert into as_Census (FName1,LName,Address1,Phone1,Email1,Talents1,GalraRenGraduate1,GraduateDate1,MaritalStatus1,FName2,MaidenName,Address2,Phone2,Email2,Talents2,GalraRenGraduate2,GraduateDate2,MaritalStatus2,IsArchive,ReasonToLeave, IP,PostDate,PlaceofEmployment1,PlacementTitle1,PlaceofEmployment2,PlacementTitle2)" & _
                                 "     Values(@FName1,@LName,@Address1,@Phone1,@Email1,@Talents1,@GalraRenGraduate1,@GraduateDate1,@MaritalStatus1,@FName2,@MaidenName,@Address2,@Phone2,@Email2,@Talents2,@GalraRenGraduate2,@GraduateDate2,@MaritalStatus2,@IsArchive,@ReasonToLeave, @IP,@PostDate,@PlaceofEmployment1,@PlacementTitle1,@PlaceofEmployment2,@PlacementTitle2);" & _
                                 " Select @@identity;"


                .Parameters.Add("@FName1", SqlDbType.VarChar, 50)
                .Parameters("@FName1").Value = txtFName1.Text

                .Parameters.Add("@LName", SqlDbType.VarChar, 50)
                .Parameters("@LName").Value = txtLName.Text

                .Parameters.Add("@Address1", SqlDbType.VarChar, 255)
                .Parameters("@Address1").Value = txtAddress1.Text

                .Parameters.Add("@Phone1", SqlDbType.VarChar, 50)
                .Parameters("@Phone1").Value = txtPhone1.Text

                .Parameters.Add("@Email1", SqlDbType.VarChar, 255)
                .Parameters("@Email1").Value = txtEmail1.Text

                .Parameters.Add("@PlaceofEmployment1", SqlDbType.VarChar, 255)
                .Parameters("@PlaceofEmployment1").Value = txtEmployment1.Text

                .Parameters.Add("@PlacementTitle1", SqlDbType.VarChar, 255)
                .Parameters("@PlacementTitle1").Value = txtJobTitle1.Text

                .Parameters.Add("@Talents1", SqlDbType.VarChar, 255)
                .Parameters("@Talents1").Value = txtTalent1.Text

                .Parameters.Add("@GalraRenGraduate1", SqlDbType.Bit, 1)
                ' CBool converts the selected item's string value, so list values must be
                ' "True"/"False" or numeric strings such as "1"/"0". If no item is selected,
                ' SelectedItem is Nothing, and the exception ends in the Catch block before
                ' anything is inserted.
                .Parameters("@GalraRenGraduate1").Value = CBool(rblGraduate1.SelectedItem.Value)

                .Parameters.Add("@GraduateDate1", SqlDbType.VarChar, 255)
                .Parameters("@GraduateDate1").Value = txtYrGraduate1.Text

                .Parameters.Add("@MaritalStatus1", SqlDbType.VarChar, 255)
                .Parameters("@MaritalStatus1").Value = txtMarital1.Text


                .Parameters.Add("@FName2", SqlDbType.VarChar, 50)
                .Parameters("@FName2").Value = txtFName2.Text

                .Parameters.Add("@Address2", SqlDbType.VarChar, 255)
                .Parameters("@Address2").Value = txtAddress2.Text

                .Parameters.Add("@MaidenName", SqlDbType.VarChar, 100)
                .Parameters("@MaidenName").Value = txtMaidenName.Text

                .Parameters.Add("@Phone2", SqlDbType.VarChar, 255)
                .Parameters("@Phone2").Value = txtPhone2.Text

                .Parameters.Add("@Email2", SqlDbType.VarChar, 255)
                .Parameters("@Email2").Value = txtEmail2.Text

                .Parameters.Add("@PlaceofEmployment2", SqlDbType.VarChar, 255)
                .Parameters("@PlaceofEmployment2").Value = txtEmployment2.Text

                .Parameters.Add("@PlacementTitle2", SqlDbType.VarChar, 255)
                .Parameters("@PlacementTitle2").Value = txtJobTitle2.Text

                .Parameters.Add("@Talents2", SqlDbType.VarChar, 255)
                .Parameters("@Talents2").Value = txtTalent2.Text

                .Parameters.Add("@GalraRenGraduate2", SqlDbType.Bit, 1)
                .Parameters("@GalraRenGraduate2").Value = CBool(rblGraduate2.SelectedItem.Value)

                .Parameters.Add("@GraduateDate2", SqlDbType.VarChar, 255)
                .Parameters("@GraduateDate2").Value = txtYrGraduate2.Text

                .Parameters.Add("@MaritalStatus2", SqlDbType.VarChar, 255)
                .Parameters("@MaritalStatus2").Value = txtMarital2.Text

                .Parameters.Add("@IsArchive", SqlDbType.Bit, 1)
                ' The archive flag comes from the rblRemove list, using the same CBool conversion
                ' and the same behaviour when nothing is selected.
                .Parameters("@IsArchive").Value = CBool(rblRemove.SelectedItem.Value)


                .Parameters.Add("@ReasonToLeave", SqlDbType.Text)
                ' The reason text is stored only when the left-parish box is checked. Otherwise an
                ' empty string is stored, even if text was typed into txtReason.
                If (chkLeftParish.Checked) Then
                    .Parameters("@ReasonToLeave").Value = txtReason.Text
                Else
                    .Parameters("@ReasonToLeave").Value = ""
                End If

                .Parameters.Add("@IP", SqlDbType.VarChar, 20)
                ' Records the client address as the web server sees it.
                .Parameters("@IP").Value = Request.ServerVariables("REMOTE_ADDR")

                .Parameters.Add("@PostDate", SqlDbType.DateTime)
                ' Uses the web server's local clock, not UTC.
                .Parameters("@PostDate").Value = System.DateTime.Now

                .Connection = conNews
                .CommandType = CommandType.Text
                If conNews.State = ConnectionState.Closed Then conNews.Open()
                ' ExecuteScalar returns an Object holding the identity value, which is converted
                ' implicitly to Integer on assignment.
                CensusID = .ExecuteScalar()
            End With


            ' The same command object is reused for every child. Its parameters are added once,
            ' and only their values are overwritten for each row.
            With cmdChildren
                .Connection = conNews
                .CommandType = CommandType.Text
                If conNews.State = ConnectionState.Closed Then conNews.Open()

                ' The VALUES list gives no column names, so its order (census id, name, age,
                ' school) must match the column order of as_Children.
                .CommandText = "Insert into as_Children Values(@CensusID, @ChildName, @Age, @School)"


                .Parameters.Add("@CensusID", SqlDbType.Int, 4)
                ' Every child row gets the identity of the census row inserted above.
                .Parameters("@CensusID").Value = CensusID

                .Parameters.Add("@ChildName", SqlDbType.VarChar, 100)

                .Parameters.Add("@Age", SqlDbType.Int, 4)

                .Parameters.Add("@School", SqlDbType.VarChar, 255)


                ' A child slot is written only when both its name and its age are non-blank; the
                ' school may be empty. If a name is given without an age, that child is skipped
                ' silently.
                If txtChild1.Text.Trim.Length > 0 And txtAge1.Text.Trim.Length > 0 Then
                    .Parameters("@ChildName").Value = txtChild1.Text
                    ' Val reads the leading number and ignores trailing text, and CInt then rounds
                    ' it. For example, "7 years" gives 7, "7.6" gives 8, and "abc" gives 0.
                    .Parameters("@Age").Value = CInt(Val(txtAge1.Text))
                    .Parameters("@School").Value = txtSchool1.Text
                    .ExecuteNonQuery()
                End If

                ' Same rule as the first slot. Each of the five slots is checked on its own, so
                ' filled slots after a skipped one are still saved.
                If txtChild2.Text.Trim.Length > 0 And txtAge2.Text.Trim.Length > 0 Then
                    .Parameters("@ChildName").Value = txtChild2.Text
                    .Parameters("@Age").Value = CInt(Val(txtAge2.Text))
                    .Parameters("@School").Value = txtSchool2.Text
                    .ExecuteNonQuery()
                End If

                ' Third child slot, handled with the same name-and-age rule.
                If txtChild3.Text.Trim.Length > 0 And txtAge3.Text.Trim.Length > 0 Then
                    .Parameters("@ChildName").Value = txtChild3.Text
                    .Parameters("@Age").Value = CInt(Val(txtAge3.Text))
                    .Parameters("@School").Value = txtSchool3.Text
                    .ExecuteNonQuery()
                End If

                ' Fourth child slot, handled with the same name-and-age rule.
                If txtChild4.Text.Trim.Length > 0 And txtAge4.Text.Trim.Length > 0 Then
                    .Parameters("@ChildName").Value = txtChild4.Text
                    .Parameters("@Age").Value = CInt(Val(txtAge4.Text))
                    .Parameters("@School").Value = txtSchool4.Text
                    .ExecuteNonQuery()
                End If

                ' Fifth and last child slot. The form has no way to record more than five
                ' children.
                If txtChild5.Text.Trim.Length > 0 And txtAge5.Text.Trim.Length > 0 Then
                    .Parameters("@ChildName").Value = txtChild5.Text
                    .Parameters("@Age").Value = CInt(Val(txtAge5.Text))
                    .Parameters("@School").Value = txtSchool5.Text
                    .ExecuteNonQuery()
                End If
            End With

            With cmdChildren
                ' Removes the four child parameters before the command is reused for the recipient
                ' lookup, which takes no parameters.
                .Parameters.Clear()
                .CommandText = "Select CensusEmails from as_AdminUsers where userid='admin'"
                .CommandType = CommandType.Text
                If conNews.State = ConnectionState.Closed Then conNews.Open()
                .Connection = conNews


                ' If no 'admin' row exists, ExecuteScalar returns Nothing. The later Nothing check
                ' then skips the email.
                sToEmail = .ExecuteScalar


            End With
            ' Closes the shared connection on the success path; the Catch block closes it on the
            ' failure path.
            If conNews.State = ConnectionState.Open Then conNews.Close()
        Catch ex As Exception
            ' Any failure goes to the trace and ends the click with CensusError, not CensusAdded.
            ' No transaction wraps the inserts, so rows already written before the failure remain.
            Trace.Warn("btnSave_Click", "The census could not be saved.", ex)
            ' Failure is signalled only through the event and the trace. lblError is not shown
            ' here, because it was hidden after the validation check passed.
            If conNews.State = ConnectionState.Open Then conNews.Close()
            RaiseEvent CensusError()
            Return
        End Try

        '******************************
        'NEW CENSUS NOTIFICATION
        '******************************

        If Not sToEmail Is Nothing AndAlso sToEmail.Trim.Length > 0 And txtLName.Text.Trim.Length > 0 Then
            ' Mail errors are swallowed by the empty Catch, so a failed notification never blocks
            ' CensusAdded.
            Try
                Dim NotifeMessage As New MailMessage

                With NotifeMessage
                    .Subject = "Census Form Notification"
                    .BodyFormat = MailFormat.Html
                    ' The sender address comes from the appSettings key "FROM_EMAIL", wrapped in
                    ' angle brackets after a display name.
                    .From = "Census Form Notification <" & ConfigurationSettings.AppSettings("FROM_EMAIL") & ">"
                    ' The To field receives the stored CensusEmails value exactly as read from the
                    ' database.
                    .To = sToEmail
                    .Priority = MailPriority.High
                    ' HtmlEncode makes any markup in the last name appear as plain text in the
                    ' HTML body. The date shown comes from a separate read of the clock, formatted
                    ' in the current culture, so it can differ slightly from the stored PostDate.
                    .Body = "<HTML><Body><p><font face='verdana,arial' size=2>A new census form has been filled by <B> " & Server.HtmlEncode(txtLName.Text) & " </b><BR><BR>Dated: " & CStr(DateTime.Now()) & "<BR><BR><BR>**Do not reply to this email</Body></HTML>"
                End With

                ' SmtpServer is a shared setting, so it is assigned from "SMTP_SERVER" just before
                ' each send.
                SmtpMail.SmtpServer = ConfigurationSettings.AppSettings("SMTP_SERVER")
                SmtpMail.Send(NotifeMessage)
            Catch ex As Exception

            End Try
        End If
        '******************************
        'NEW CENSUS NOTIFICATION
        '******************************


        RaiseEvent CensusAdded()

    End Sub

End Class
