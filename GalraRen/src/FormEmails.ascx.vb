Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Security.Cryptography

Partial Public MustInherit Class FormEmails
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' The connection is built per control instance from the sConnection app setting. Whichever
    ''' handler needs it first opens it, and Page_Unload closes it, so a request uses at most one
    ''' open connection.
    ''' </summary>
    Dim conn As New SqlConnection(ConfigurationSettings.AppSettings("sConnection"))
    ''' <summary>
    ''' One command object is shared by Page_Load and Update_Click. Each branch resets CommandText,
    ''' CommandType and Connection before executing, so no earlier query's settings carry over.
    ''' </summary>
    Dim cmd As New SqlCommand
    ''' <summary>
    ''' This holds the FormType value. Every handler branches on it to choose the table and column
    ''' the text box reads from and writes to.
    ''' </summary>
    Private _FormType As String
    ''' <summary>
    ''' It must be set before Load, for example as an attribute in the control's markup, because
    ''' Page_Load reads it then. A value matching none of the Case labels leaves the box blank and
    ''' makes Update do nothing.
    ''' </summary>
    Public Property FormType() As String
        Get
            Return _FormType
        End Get
        Set(ByVal Value As String)
            _FormType = Value
        End Set

    End Property

    ''' <summary>
    ''' Init runs before Load. The InitializeComponent it calls has an empty body, so this handler
    ''' adds no setup of its own.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Loads the stored text only on the first request. On a postback, Load runs before the Update
    ''' click handler, so reloading here would overwrite the user's edits with the database value
    ''' before they were saved.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then


            ' Each branch reads one column with ExecuteScalar, which returns the first column of
            ' the first row, so the table is treated as a single settings row. A table with no
            ' rows returns Nothing rather than DBNull.
            Select Case _FormType
                Case "Census"
                    With cmd
                        .CommandText = "Select CensusEmails from as_AdminUsers"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        ' Open only if closed, because conn is shared with Update_Click and is
                        ' closed only in Page_Unload.
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        ' IIf evaluates both arguments, then a NULL column becomes an empty
                        ' string. Any other value is assigned to Text through implicit conversion
                        ' to String.
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                ' The Case labels must exactly match the string the hosting page puts in FormType.
                ' Each label pairs with one column, and the column name can differ from the label.
                Case "Alumni"
                    With cmd
                        .CommandText = "Select AlumniEmails from as_AdminUsers"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                Case "Picnic"
                    With cmd
                        .CommandText = "Select PicnicEmails from as_AdminUsers"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                ' The label is kept exactly as written, matching the ServeyEmails column it reads.
                Case "Servey"
                    With cmd
                        .CommandText = "Select ServeyEmails from as_AdminUsers"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                ' The label Volunteer maps to the ParentVolunteerEmails column, so the page must
                ' pass Volunteer, not the column name.
                Case "Volunteer"
                    With cmd
                        .CommandText = "SELECT ParentVolunteerEmails FROM as_AdminUsers"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                Case "Coach"
                    With cmd
                        .CommandText = "SELECT coachemails FROM as_AdminUsers"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                Case "CYO"
                    With cmd
                        .CommandText = "SELECT cyoemails FROM as_AdminUsers"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                ' SportsEval maps to SportsEvaluationEmails. The label and column differ, as with
                ' Volunteer.
                Case "SportsEval"
                    With cmd
                        .CommandText = "SELECT SportsEvaluationEmails FROM as_AdminUsers"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                ' The three DDL cases read from as_dropdownlists instead of as_AdminUsers. The
                ' same text box then edits a stored dropdown source value rather than an email
                ' list, and shows it as one raw string.
                Case "CYOSportsDDL"
                    With cmd
                        .CommandText = "SELECT CYO_Sport FROM as_dropdownlists"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                Case "CYOSeasonDDL"
                    With cmd
                        .CommandText = "SELECT CYO_Season FROM as_dropdownlists"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
                ' The last branch. It follows the same open-if-closed, read-scalar, NULL-to-empty
                ' pattern as every case above.
                Case "CYOGradeDDL"
                    With cmd
                        .CommandText = "SELECT CYO_Grade FROM as_dropdownlists"
                        .Connection = conn
                        .CommandType = CommandType.Text
                        If conn.State = ConnectionState.Closed Then
                            conn.Open()
                        End If
                        Dim Results As Object = .ExecuteScalar
                        txtEmails.Text = IIf(IsDBNull(Results), "", Results)
                    End With
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Runs on postback after Load, when txtEmails holds the user's posted text. It writes that
    ''' text back to the column that Page_Load read for the same FormType.
    ''' </summary>
    Private Sub Update_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Update.Click
        ' Each UPDATE has no WHERE clause, so the text goes to every row of the table. This
        ' matches the single-row read in Page_Load.
        Select Case _FormType
            Case "Census"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_AdminUsers set CensusEmails=@Emails"
                    ' Clearing the Parameters collection leaves exactly one @Emails parameter on
                    ' the reused command, whatever was added earlier.
                    .Parameters.Clear()
                    ' The text is passed as a parameter, so quotes or other characters in the list
                    ' are sent as data rather than becoming part of the SQL text.
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    ' Opening the connection only when it is closed covers a postback whose Load
                    ' skipped the query and left the connection unopened.
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    ' The affected-row count is ignored, and the page gives no success message.
                    ' After the postback the box keeps showing the posted text that was just
                    ' saved.
                    .ExecuteNonQuery()
                End With
            Case "Alumni"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_AdminUsers set AlumniEmails=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
            Case "Picnic"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_AdminUsers set PicnicEmails=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
            Case "Servey"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_AdminUsers set ServeyEmails=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
            Case "Volunteer"
                With cmd
                    .CommandType = CommandType.Text
                    ' The UPDATE column must stay paired with the SELECT column of the same case
                    ' in Page_Load. Otherwise the saved text would not reappear on the next visit.
                    .CommandText = "Update as_AdminUsers set ParentVolunteerEmails=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
            Case "Coach"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_AdminUsers set coachemails=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
            Case "CYO"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_AdminUsers set cyoemails=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
            Case "SportsEval"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_AdminUsers set SportsEvaluationEmails=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
            ' The dropdown-list cases reuse the @Emails parameter name even though the value is a
            ' dropdown entry, and they target as_dropdownlists.
            Case "CYOSportsDDL"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_dropdownlists set CYO_Sport=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
            Case "CYOSeasonDDL"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_dropdownlists set CYO_Season=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
            ' The last update branch. Adding a new FormType means adding a matching Case here and
            ' in Page_Load.
            Case "CYOGradeDDL"
                With cmd
                    .CommandType = CommandType.Text
                    .CommandText = "Update as_dropdownlists set CYO_Grade=@Emails"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Emails", txtEmails.Text))
                    .Connection = conn
                    If conn.State = ConnectionState.Closed Then
                        conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With
        End Select
    End Sub

    ''' <summary>
    ''' Unload runs after rendering for every request, so the connection opened by either handler is
    ''' released even when no Case matched. The Open check skips the close when nothing opened it.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If conn.State = ConnectionState.Open Then
            conn.Close()
        End If
    End Sub
End Class
