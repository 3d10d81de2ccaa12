' Adds a row to as_News or edits an existing one, depending on whether an id query parameter is
' present. On the first request in edit mode, LoadNews fills the form from that row. SaveBtn_Click
' then inserts or updates using parameterised SQL. Both methods share the Conn field, close it on
' both success and failure, and write any exception message into the response.
Imports System.Data.SqlClient
Imports System.Configuration


Public Class addNews
    Inherits System.Web.UI.Page
    Protected WithEvents RequiredFieldValidator5 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RegularExpressionValidator1 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents Requiredfieldvalidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents SaveBtn As System.Web.UI.WebControls.Button
    Protected WithEvents summaryTB As System.Web.UI.WebControls.TextBox
    Protected WithEvents DetailsTB As System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator12 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents dateTB As System.Web.UI.WebControls.TextBox
    Protected WithEvents sourceLinkTB As System.Web.UI.WebControls.TextBox
    Protected WithEvents addNewsHeading As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents titleTB As System.Web.UI.WebControls.TextBox
    Protected WithEvents NewsTypeDDL As System.Web.UI.WebControls.DropDownList
    Protected WithEvents NewsTable As System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' Created from the sConnection setting when the page object is built; LoadNews and
    ''' SaveBtn_Click both open and close this same instance.
    ''' </summary>
    Protected WithEvents Conn As New SqlConnection(ConfigurationSettings.AppSettings("sConnection"))
    Protected WithEvents Message As System.Web.UI.WebControls.Label
#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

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
        ' Put user code to initialize the page here
        Dim id As String = ""
        ' Fields are loaded only when the page is not a postback, so user edits survive postbacks.
        ' A non-numeric id loads nothing but leaves the page in edit mode, and SaveBtn_Click's
        ' later Integer conversion then fails inside its Try.
        If Not (Request.Params("id") Is Nothing) Then
            id = Request.Params("id").ToString
            addNewsHeading.InnerHtml = "Edit News"
            If Not Page.IsPostBack Then
                Message.Text = ""
                If id <> "" Then
                    If IsNumeric(id) Then
                        ' IsNumeric also accepts decimals: "2.7" passes, and CType rounds it to 3.
                        If CType(id, Integer) > 0 Then LoadNews(id)
                    End If
                End If
            End If
        Else
            addNewsHeading.InnerHtml = "Add News"
        End If
        ' The onclick passes the box and its ClientID with the MM/dd/yyyy pattern, so the picker
        ' writes the same format that LoadNews produces.
        dateTB.Attributes.Add("onclick", "cal.select(document.getElementById('" & dateTB.ClientID & "'),'" & dateTB.ClientID & "','MM/dd/yyyy');")
        dateTB.Attributes.Add("style", "width:154px;")
    End Sub

    Private Sub LoadNews(ByVal id As String)
        Try
            Dim Cmd As New SqlCommand
            Dim Qry As String = ""
            Dim title As String = titleTB.Text.Replace("'", "''")
            Dim source As String = sourceLinkTB.Text.Replace("'", "''")
            Dim dateNews As String = dateTB.Text.Replace("'", "''")
            Dim summary As String = summaryTB.Text.Replace("'", "''")
            Dim details As String = DetailsTB.Text.Replace("'", "''")
            Dim sltently As String
            Dim dr As SqlDataReader
            Qry = "select * from as_News where ID = @ID"
            Cmd.Parameters.AddWithValue("@ID", CType(id, Integer))
            If Qry <> "" Then
                If Conn.State = ConnectionState.Closed Then
                    Conn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
                End If
                With Cmd
                    .CommandText = Qry
                    .CommandType = CommandType.Text
                    If Conn.State = ConnectionState.Closed Then Conn.Open()
                    .Connection = Conn
                    dr = .ExecuteReader
                End With
                ' If more than one row matched, the last row's values are the ones left in the
                ' fields.
                If dr.HasRows Then
                    Dim nDate As Date
                    While dr.Read
                        nDate = dr.Item("Date")
                        ' The round trip through ToShortDateString drops the time part. The text
                        ' is then rebuilt by hand as MM/dd/yyyy: month 7 and day 3 give "07/03/"
                        ' followed by the year.
                        Dim modDate As Date = CType((nDate.ToShortDateString), Date)
                        If modDate.Month < 10 Then
                            dateTB.Text = "0" & modDate.Month
                        Else
                            dateTB.Text = modDate.Month
                        End If
                        If modDate.Day < 10 Then
                            dateTB.Text = dateTB.Text & "/0" & modDate.Day
                        Else
                            dateTB.Text = dateTB.Text & "/" & modDate.Day
                        End If
                        dateTB.Text = dateTB.Text & "/" & modDate.Year
                        ' A NULL column makes CType throw; the Catch below closes the connection
                        ' and writes the message.
                        titleTB.Text = CType(dr.Item("Title"), String)
                        sourceLinkTB.Text = CType(dr.Item("Source"), String)
                        summaryTB.Text = CType(dr.Item("Summary"), String)
                        DetailsTB.Text = CType(dr.Item("Details"), String)
                        sltently = CType(dr.Item("Type"), String)
                    End While
                End If
                ' If no row was read, sltently is still Nothing, which VB compares equal to "", so
                ' the dropdown is left unchanged.
                If sltently <> "" Then
                    ' Maps the stored Type text to a fixed item position, so this depends on the
                    ' dropdown's item order. Any unlisted value selects index 6.
                    If sltently = "boosters" Then
                        NewsTypeDDL.SelectedIndex = 0
                    ElseIf sltently = "home" Then
                        NewsTypeDDL.SelectedIndex = 1
                    ElseIf sltently = "school" Then
                        NewsTypeDDL.SelectedIndex = 2
                    ElseIf sltently = "church" Then
                        NewsTypeDDL.SelectedIndex = 3
                    ElseIf sltently = "cevent" Then
                        NewsTypeDDL.SelectedIndex = 4
                    ElseIf sltently = "sevent" Then
                        NewsTypeDDL.SelectedIndex = 5
                    Else
                        NewsTypeDDL.SelectedIndex = 6
                    End If
                End If
                If Conn.State = ConnectionState.Open Then Conn.Close()
            End If
        Catch ex As Exception
            If Conn.State = ConnectionState.Open Then Conn.Close()
            ' The raw exception text goes into the page output ahead of the rendered form.
            Response.Write(ex.Message)
        End Try
    End Sub

    Private Function GetBaseUrl() As String
        Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
        GetBaseUrl = context.Request.Url.Scheme & Uri.SchemeDelimiter & _
            context.Request.Url.Authority & _
            context.Request.ApplicationPath.TrimEnd("/"c) + "/"
    End Function

    ''' <summary>
    ''' With no id the page inserts, otherwise it updates that row. The insert lists values by
    ''' position, with a literal 1 between Details and Type, so it requires as_News columns in
    ''' exactly that order.
    ''' </summary>
    Private Sub SaveBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBtn.Click
        Try
            Dim Cmd As New SqlCommand
            Dim Qry As String = ""
            Dim id As String = ""
            If Not (Request.Params("id") Is Nothing) Then
                id = Request.Params("id").ToString
            End If
            Dim title As String = titleTB.Text
            Dim source As String = sourceLinkTB.Text
            Dim dateNews As String = dateTB.Text
            Dim summary As String = summaryTB.Text
            Dim details As String = DetailsTB.Text
            If id = "" Then
                Qry = "insert into as_News values(@Date,@Title,@Source,@Summary,@Details,1,@Type)"
            Else
                Qry = "update as_News set Date=@Date,Title=@Title,Source=@Source,Summary=@Summary,Details=@Details,Type=@Type where ID = @ID"
                ' @ID is added only for updates; the insert text has no @ID placeholder.
                Cmd.Parameters.AddWithValue("@ID", CType(id, Integer))
            End If
            If Qry <> "" Then
                If Conn.State = ConnectionState.Closed Then
                    Conn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
                End If
                ' CDate parses with the current culture, so month-first text reads as intended
                ' only under a month-first culture; empty or unparsable text throws and is caught
                ' below.
                With Cmd
                    .CommandText = Qry
                    .CommandType = CommandType.Text
                    ' The MM/dd/yyyy text goes in as a date.
                    .Parameters.AddWithValue("@Date", CDate(dateNews))
                    .Parameters.AddWithValue("@Title", title)
                    .Parameters.AddWithValue("@Source", source)
                    .Parameters.AddWithValue("@Summary", summary)
                    .Parameters.AddWithValue("@Details", details)
                    ' SelectedValue is stored as Type, so the dropdown values must be the strings
                    ' LoadNews maps back to positions.
                    .Parameters.AddWithValue("@Type", NewsTypeDDL.SelectedValue)
                    If Conn.State = ConnectionState.Closed Then Conn.Open()
                    .Connection = Conn
                    .ExecuteNonQuery()
                End With
                If id = "" Then
                    Message.Text = "News successfully saved"
                Else
                    Message.Text = "News successfully updated"
                End If
                ' The inline style turns the success text green and centres it.
                Message.Attributes.Add("style", "text-align:center;color:green;")
                If Conn.State = ConnectionState.Open Then Conn.Close()
            End If
        Catch ex As Exception
            ' Closing here as well keeps the shared connection from staying open when the
            ' conversion, parse or query fails.
            If Conn.State = ConnectionState.Open Then Conn.Close()
            Response.Write(ex.Message)
        End Try
    End Sub
End Class
