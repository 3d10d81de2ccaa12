' A web form that records one household's census entry and saves it when the button is clicked.
' The entry covers two adults, up to five children, and a choice to leave with a reason.
' btnSave_Click inserts the household row and reads back its new identity. It then reuses a second
' command to add one child row per filled-in name against that identity, reads the admin
' notification addresses, and mails an HTML notice. The children depend on the identity, so the
' household insert must run first. The single connection field is opened on demand before each
' command.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls


''' <summary>
''' Code-behind for the census form: the Protected WithEvents fields are bound to the markup's
''' controls of the same IDs, and only the save click does any work.
''' </summary>
Public Class CensusPage
    Inherits System.Web.UI.Page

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

    ''' <summary>
    ''' Fields ending in 1 belong to the first adult and those ending in 2 to the second; txtChildN,
    ''' txtAgeN and txtSchoolN make up five child slots, with txtSchool5 declared after the button
    ''' but belonging to slot five.
    ''' </summary>
    Protected WithEvents txtLName As System.Web.UI.WebControls.TextBox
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
    Protected WithEvents txtChild1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSchool1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChild2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSchool2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChild3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSchool3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChild4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSchool4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChild5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAge5 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Its selected value feeds IsArchive through CBool, so each item's Value must be text CBool
    ''' accepts, such as True, False or a number.
    ''' </summary>
    Protected WithEvents rblRemove As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents txtReason As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents txtSchool5 As System.Web.UI.WebControls.TextBox

    ' Shared by the save's commands, and closed in Page_Unload, since a failed insert or mail send
    ' leaves the handler early.
    Private cnn As New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))

    ''' <summary>
    ''' Nothing is pre-filled or restored here, so the form shows whatever the controls' markup and
    ''' view state give it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' Each command commits on its own as it runs, so the household row is already stored by the
    ''' time the child inserts, the address lookup and the mail send happen.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Dim cmdInsert As New SqlCommand
        Dim cmdChild As New SqlCommand
        ' Receives the identity of the new as_Census row and links every child row to it.
        Dim CensusID As Integer

        With cmdInsert
            '------------------------------------------------------------
            .CommandText = "Insert into as_Census (FName1,LName,Address1,Phone1,Email1,PlaceofEmployment1,Talents1,GalraRenGraduate1,GraduateDate1,MaritalStatus1,FName2,MaidenName,Address2,Phone2,Email2,PlaceofEmployment2,Talents2,GalraRenGraduate2,GraduateDate2,MaritalStatus2,IsArchive,ReasonToLeave, IP) Values(@FName1,@LName,@Address1,@Phone1,@Email1,@PlaceofEmployment1,@Talents1,@GalraRenGraduate1,@GraduateDate1,@MaritalStatus1,@FName2,@MaidenName,@Address2,@Phone2,@Email2,@PlaceofEmployment2,@Talents2,@GalraRenGraduate2,@GraduateDate2,@MaritalStatus2,@IsArchive,@ReasonToLeave, @IP); Select @@identity;"

            ' Each text parameter's size caps what is sent: SqlClient cuts longer input down to
            ' that length instead of raising an error.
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
            .Parameters.Add("@Talents1", SqlDbType.VarChar, 255)
            .Parameters("@Talents1").Value = txtTalent1.Text
            .Parameters.Add("@GalraRenGraduate1", SqlDbType.Bit, 1)
            ' Requires an option to be chosen; with none, SelectedItem is Nothing and reading its
            ' Value throws before anything is saved.
            .Parameters("@GalraRenGraduate1").Value = CBool(rblGraduate1.SelectedItem.Value)
            ' The year is kept as text, as the column holds it, so it may be left empty.
            .Parameters.Add("@GraduateDate1", SqlDbType.VarChar, 255)
            .Parameters("@GraduateDate1").Value = txtYrGraduate1.Text
            .Parameters.Add("@MaritalStatus1", SqlDbType.VarChar, 50)
            .Parameters("@MaritalStatus1").Value = txtMarital1.Text
            .Parameters.Add("@FName2", SqlDbType.VarChar, 50)
            .Parameters("@FName2").Value = txtFName2.Text
            .Parameters.Add("@Address2", SqlDbType.VarChar, 255)
            .Parameters("@Address2").Value = txtAddress2.Text
            .Parameters.Add("@MaidenName", SqlDbType.VarChar, 100)
            .Parameters("@MaidenName").Value = txtMaidenName.Text
            .Parameters.Add("@Phone2", SqlDbType.VarChar, 50)
            .Parameters("@Phone2").Value = txtPhone2.Text
            .Parameters.Add("@Email2", SqlDbType.VarChar, 255)
            .Parameters("@Email2").Value = txtEmail2.Text
            .Parameters.Add("@PlaceofEmployment2", SqlDbType.VarChar, 255)
            .Parameters("@PlaceofEmployment2").Value = txtEmployment2.Text
            .Parameters.Add("@Talents2", SqlDbType.VarChar, 255)
            .Parameters("@Talents2").Value = txtTalent2.Text
            .Parameters.Add("@GalraRenGraduate2", SqlDbType.Bit, 1)
            .Parameters("@GalraRenGraduate2").Value = CBool(rblGraduate2.SelectedItem.Value)
            .Parameters.Add("@GraduateDate2", SqlDbType.VarChar, 255)
            .Parameters("@GraduateDate2").Value = txtYrGraduate2.Text
            .Parameters.Add("@MaritalStatus2", SqlDbType.VarChar, 50)
            .Parameters("@MaritalStatus2").Value = txtMarital2.Text
            .Parameters.Add("@IsArchive", SqlDbType.Bit, 1)
            .Parameters("@IsArchive").Value = CBool(rblRemove.SelectedItem.Value)
            .Parameters.Add("@ReasonToLeave", SqlDbType.VarChar, 255)
            .Parameters("@ReasonToLeave").Value = txtReason.Text
            .Parameters.Add("@IP", SqlDbType.VarChar, 20)
            ' The client address as the server sees it; an IPv4 address in dotted form fits within
            ' the 20 characters.
            .Parameters("@IP").Value = Request.ServerVariables("REMOTE_ADDR")
            '------------------------------------------------------------
            .Connection = cnn
            .CommandType = CommandType.Text
            ' State 0 is ConnectionState.Closed, so the connection is opened only if it isn't open
            ' already.
            If cnn.State = 0 Then cnn.Open()
            ' @@identity comes back as a decimal value, and CType narrows it to the Integer key
            ' the children need.
            CensusID = CType(.ExecuteScalar(), Integer)
        End With

        With cmdChild
            .Connection = cnn
            .CommandType = CommandType.Text
            ' After the household insert the connection is normally still open, so this check only
            ' opens it if something closed it in between.
            If cnn.State = 0 Then cnn.Open()
            ' With no column list, values bind to as_Children's columns in table order: census id,
            ' name, age, school. The table's insertable columns must match that order and count.
            .CommandText = "Insert into as_Children Values(@CensusID, @ChildName, @Age, @School)"
            ' The four parameters are added once and CensusID stays fixed; the other three are
            ' overwritten for each child before every execute.
            .Parameters.Add("@CensusID", SqlDbType.Int, 4)
            .Parameters("@CensusID").Value = CensusID
            .Parameters.Add("@ChildName", SqlDbType.VarChar, 100)
            .Parameters.Add("@Age", SqlDbType.Int, 4)
            .Parameters.Add("@School", SqlDbType.VarChar, 255)
            ' Only the name decides whether a slot is saved: a name of spaces counts as empty, and
            ' an age or school typed without a name is dropped. Slots are independent, so child 3
            ' is stored even if slots 1 and 2 are blank.
            If txtChild1.Text.Trim.Length > 0 Then
                .Parameters("@ChildName").Value = txtChild1.Text
                ' Val reads only the leading number, so "12 years" gives 12, and an empty or
                ' non-numeric age gives 0.
                .Parameters("@Age").Value = CInt(Val(txtAge1.Text))
                .Parameters("@School").Value = txtSchool1.Text
                .ExecuteNonQuery()
            End If
            If txtChild2.Text.Trim.Length > 0 Then
                .Parameters("@ChildName").Value = txtChild2.Text
                .Parameters("@Age").Value = CInt(Val(txtAge2.Text))
                .Parameters("@School").Value = txtSchool2.Text
                .ExecuteNonQuery()
            End If
            If txtChild3.Text.Trim.Length > 0 Then
                .Parameters("@ChildName").Value = txtChild3.Text
                .Parameters("@Age").Value = CInt(Val(txtAge3.Text))
                .Parameters("@School").Value = txtSchool3.Text
                .ExecuteNonQuery()
            End If
            If txtChild4.Text.Trim.Length > 0 Then
                .Parameters("@ChildName").Value = txtChild4.Text
                .Parameters("@Age").Value = CInt(Val(txtAge4.Text))
                .Parameters("@School").Value = txtSchool4.Text
                .ExecuteNonQuery()
            End If
            If txtChild5.Text.Trim.Length > 0 Then
                .Parameters("@ChildName").Value = txtChild5.Text
                .Parameters("@Age").Value = CInt(Val(txtAge5.Text))
                .Parameters("@School").Value = txtSchool5.Text
                .ExecuteNonQuery()
            End If
        End With

        Dim strEmail As String

        '------------------------------------------------
        ' Send emails to admin
        '------------------------------------------------
        With cmdChild
            ' Reuses cmdChild, so its four child parameters are still attached and sent, but this
            ' query doesn't reference them. ExecuteScalar yields only the first row's
            ' CensusEmails, so any further admin rows are not read.
            .CommandText = "Select CensusEmails from as_AdminUsers"
            .CommandType = CommandType.Text
            If cnn.State = 0 Then cnn.Open()
            .Connection = cnn
            strEmail = CStr(.ExecuteScalar())
        End With

        Dim mMessage As New System.Web.Mail.MailMessage
        With mMessage
            .BodyFormat = System.Web.Mail.MailFormat.Html
            .From = "Census Form Notification <notify@census-office.example>"
            ' The stored value is used as it stands, so several recipients must already be
            ' separated with semicolons in the column.
            .To = strEmail
            .Priority = System.Web.Mail.MailPriority.High
            ' The last name is HTML-encoded so markup typed into the form appears as text in the
            ' mail; the date is the server's local time in its current culture format.
            .Body = "<HTML><Body><p><font face='verdana,arial' size=2>A new census form has been filled by <B> " & Server.HtmlEncode(txtLName.Text) & " </b><BR><BR>Dated: " & System.DateTime.Now & "</Body></HTML>"
        End With
        ' SmtpServer isn't set here, so System.Web.Mail sends through the local SMTP service. A
        ' failure at this point comes after all rows are saved and skips the Close below.
        System.Web.Mail.SmtpMail.Send(mMessage)

        ' State 1 is ConnectionState.Open.
        If cnn.State = 1 Then cnn.Close()
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        ' Runs at the end of every request, including ones without a save, where the connection
        ' was never opened and nothing happens.
        If cnn.State = ConnectionState.Open Then cnn.Close()
    End Sub
    
End Class
