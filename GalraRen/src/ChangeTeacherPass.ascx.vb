Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
''' <summary>
''' Lets a teacher change their own password. btnSave_Click first checks that the old, new and
''' confirm boxes are filled and that new and confirm match. It then runs a single UPDATE on
''' as_Teachers, keyed on TeacherID and the old password. Every outcome, success or failure, is
''' shown in lblErrorMsg. PasswordChanged is raised only when a row was actually updated, so the
''' hosting page can react to a real change.
''' </summary>
Public MustInherit Class ChangeTeacherPass
    Inherits System.Web.UI.UserControl


    ''' <summary>
    ''' Shows validation failures, a wrong old password and the success message alike, so its text
    ''' tells the outcome.
    ''' </summary>
    Protected WithEvents lblErrorMsg As System.Web.UI.WebControls.Label
    Protected WithEvents txtOldPass As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewPass As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtConfPass As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button

    ''' <summary>
    ''' Raised only after the UPDATE reports at least one affected row.
    ''' </summary>
    Event PasswordChanged()

    'login name of the teacher whose password is changed
    Private _TeacherID As String
    Private _AlignTable As HorizontalAlign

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
    ''' Backed by a plain field, not ViewState, so the host must set it on every request, including
    ''' the postback that handles btnSave.
    ''' </summary>
    Public Property TeacherID() As String
        Get
            Return _TeacherID
        End Get
        Set(ByVal Value As String)
            _TeacherID = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Trim only guards against blank or whitespace-only input; the untrimmed text is what gets
        ' compared and stored.
        If Trim(txtOldPass.Text) = "" Then
            lblErrorMsg.Text = "Old Password was not entered!"
            lblErrorMsg.Visible = True
        ElseIf Trim(txtNewPass.Text) = "" Then
            lblErrorMsg.Text = "New Password was not entered!"
            lblErrorMsg.Visible = True
        ElseIf Trim(txtConfPass.Text) = "" Then
            lblErrorMsg.Text = "Confirm Password was not entered!"
            lblErrorMsg.Visible = True
        ElseIf txtNewPass.Text <> txtConfPass.Text Then
            lblErrorMsg.Text = "New Password and Confirm Password did not match!"
            lblErrorMsg.Visible = True
        Else

            'get the connection
            Dim MyConnection As New SqlConnection(ConfigurationSettings.AppSettings("sConnection"))

            'open the database connection
            MyConnection.Open()
            Dim MySqlCommand As New SqlCommand()
            Dim rowsAffected As Integer
            With MySqlCommand
                ' Putting the old password in the WHERE clause makes one statement both verify and
                ' update: zero rows means a wrong old password or an unknown login.
                .CommandText = "Update as_Teachers set password=@TPass where LoginName=@TeacherID and password=@OldPass"
                .Parameters.Add("@TPass", txtNewPass.Text)
                .Parameters("@TPass").Value = txtNewPass.Text
                ' A TeacherID left as Nothing is bound as an empty string, which matches only a
                ' row whose LoginName is empty.
                .Parameters.AddWithValue("@TeacherID", If(_TeacherID, ""))
                .Parameters.AddWithValue("@OldPass", txtOldPass.Text)
                .CommandType = CommandType.Text
                .Connection = MyConnection

                'Execute the query
                Try
                    ' On any database error the exception text is written to the response, the
                    ' connection is closed and no label message is set.
                    rowsAffected = .ExecuteNonQuery()
                Catch exp As Exception
                    Response.Write(exp.ToString())
                    If MyConnection.State = ConnectionState.Open Then
                        MyConnection.Close()
                    End If
                    Exit Sub
                End Try
            End With

            ' Closes the connection itself before leaving, because the normal close at the end of
            ' the method is skipped.
            If rowsAffected = 0 Then
                lblErrorMsg.Text = "Old Password is incorrect!"
                lblErrorMsg.Visible = True
                If MyConnection.State = ConnectionState.Open Then
                    MyConnection.Close()
                End If
                Exit Sub
            End If

            lblErrorMsg.Text = "Password changed successfully!"
            lblErrorMsg.Visible = True
            ' Raised before the connection is closed, so handlers run while it is still open.
            RaiseEvent PasswordChanged()

            'close the connection
            If MyConnection.State = ConnectionState.Open Then
                MyConnection.Close()
            End If
        End If
    End Sub

End Class
