' Builds a manager page that lists survey responses from the GetServey stored procedure in a
' DataGrid, lets the grid be re-sorted by column, and streams the same rows as a CSV download.
' InitializeComponent wires the adapter, its stored-procedure command and the shared Conn
' connection, and Page_Init then gives Conn its connection string from application settings. While
' the grid binds, each Item row gets per-answer counts and percentages for four questions,
' computed by separate COUNT queries against as_Technology_Servey over Conn. Those queries may
' leave Conn open, and Page_Unload closes it. The typed dataset is created anew on every request,
' so each handler that needs the rows fills it again.
Imports System.Web.UI.WebControls

Public Class MgrTechnologyServey
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.DA_Servey1 = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.Conn = New System.Data.SqlClient.SqlConnection
        Me.DS_Servey1 = New GalraRen.DS_Servey
        Me.SqlConnection2 = New System.Data.SqlClient.SqlConnection
        CType(Me.DS_Servey1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'DA_Servey1
        '
        Me.DA_Servey1.SelectCommand = Me.SqlSelectCommand1
        Me.DA_Servey1.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetServey", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("id", "id"), New System.Data.Common.DataColumnMapping("FirstName", "FirstName"), New System.Data.Common.DataColumnMapping("LastName", "LastName"), New System.Data.Common.DataColumnMapping("Question1", "Question1"), New System.Data.Common.DataColumnMapping("Question2", "Question2"), New System.Data.Common.DataColumnMapping("Question3", "Question3"), New System.Data.Common.DataColumnMapping("Question4", "Question4"), New System.Data.Common.DataColumnMapping("Question5", "Question5"), New System.Data.Common.DataColumnMapping("IP", "IP")})})
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "[GetServey]"
        Me.SqlSelectCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlSelectCommand1.Connection = Me.Conn
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'DS_Servey1
        '
        Me.DS_Servey1.DataSetName = "DS_Servey1"
        Me.DS_Servey1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'SqlConnection2
        '
        Me.SqlConnection2.ConnectionString = "workstation id=dbserver.example;packet size=4096;integrated security=SSPI;data source=dbserver.example" & _
        ";persist security info=False;initial catalog=Online_galraren2"
        CType(Me.DS_Servey1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    ''' <summary>
    ''' Runs the GetServey stored procedure through SqlSelectCommand1 and maps its result set to the
    ''' GetServey table; the handlers read the rows back as Tables(0) of DS_Servey1.
    ''' </summary>
    Protected WithEvents DA_Servey1 As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents SqlConnection1 As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' Shared by the adapter's select command and by the summary queries in
    ''' DG_Servey_ItemDataBound; its connection string is assigned in Page_Init, after
    ''' InitializeComponent creates it.
    ''' </summary>
    Protected WithEvents Conn As System.Data.SqlClient.SqlConnection
    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlConnection2 As System.Data.SqlClient.SqlConnection
    Protected WithEvents DG_Servey As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Created empty on every request, so it holds rows only after a Fill in the current request.
    ''' </summary>
    Protected WithEvents DS_Servey1 As GalraRen.DS_Servey
    Protected WithEvents Counter1 As GalraRen.Counter
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Protected WithEvents lnkExport As System.Web.UI.WebControls.LinkButton
#End Region

    ''' <summary>
    ''' InitializeComponent must run first because it creates Conn without a connection string; the
    ''' string is then read from the sConnection application setting before any Fill or query uses
    ''' Conn.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        If Conn.State = ConnectionState.Closed Then
            Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the first request fills and binds the grid here; on postbacks the grid is not
        ' rebound by this handler, and the sort and export handlers fill the dataset themselves.
        If Not Page.IsPostBack Then
            Counter1.PageID = 2466
            ' Fill opens and closes Conn itself when it starts closed, so this call does not leave
            ' the connection open.
            DA_Servey1.Fill(DS_Servey1)
            DG_Servey.DataSource = New DataView(DS_Servey1.Tables(0))

            ' DataBind raises ItemDataBound once per grid item, which is where the question
            ' summaries are written into each row.
            DG_Servey.DataBind()
        End If
    End Sub

    Private Sub lnkExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkExport.Click
        Dim MyColumn As DataColumn
        Dim MyRow As DataRow
        Dim MyValue As Object
        Dim MyString As String

        Dim EntryId As Integer

        ' Headers are cleared first so the reply is sent as a CSV attachment named AlumniData.csv
        ' instead of as a page.
        Response.ClearHeaders()
        Response.AddHeader("Content-Type", "text/csv")
        Response.AddHeader("Content-Disposition", "attachment; filename=AlumniData.csv")


        DA_Servey1.Fill(DS_Servey1)
        'Send Headers
        For Each MyColumn In DS_Servey1.Tables(0).Columns

            ' Each column name is followed by a comma, so the header line, like every data line,
            ' ends with a trailing comma.
            Response.Write(MyColumn.ColumnName & ",")

        Next
        Response.Write(ControlChars.CrLf)

        'Send Data
        For Each MyRow In DS_Servey1.Tables(0).Rows
            For Each MyColumn In DS_Servey1.Tables(0).Columns
                MyValue = MyRow(MyColumn)
                If MyColumn.ColumnName.Trim.ToUpper = "ID" Then
                    EntryId = CInt(MyValue)
                End If
                ' A null value writes only the separator, leaving an empty unquoted field.
                If IsDBNull(MyValue) Then
                    Response.Write(",")
                Else
                    ' Every non-null value is turned into text and quoted. Carriage returns and
                    ' line feeds become backslash escapes so a record stays on one line, and
                    ' embedded double quotes are doubled per CSV quoting; for example the text He
                    ' said "no" is written as "He said ""no""",
                    MyString = CType(MyValue, String)
                    MyString = Replace(MyString, Chr(13), Chr(92) & Chr(114))
                    MyString = Replace(MyString, Chr(10), Chr(92) & Chr(110))
                    MyString = Replace(MyString, Chr(34), Chr(34) & Chr(34))

                    Response.Write(Chr(34) & MyString & Chr(34) & ",")
                End If
            Next
            Response.Write(ControlChars.CrLf)
        Next

        ' Response.End ends the request here, so the rest of the page life cycle renders no markup
        ' into the downloaded file.
        Response.End()

    End Sub

    ''' <summary>
    ''' Fills the four question labels of an Item row with counts and rounded percentages for fixed
    ''' answer choices. The counts cover the whole as_Technology_Servey table, not the row being
    ''' bound, so every Item row shows the same summary and each one runs seventeen queries. Items
    ''' of other types, including AlternatingItem, header and footer, are left untouched.
    ''' </summary>
    Private Sub DG_Servey_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_Servey.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Then
            Dim cmd As SqlClient.SqlCommand
            ' The item template must contain Label controls with these four IDs for the Text and
            ' ToolTip assignments below to work.
            Dim txtQuestion1 As Label = e.Item.FindControl("txtQuestion1")
            Dim txtQuestion2 As Label = e.Item.FindControl("txtQuestion2")
            Dim txtQuestion3 As Label = e.Item.FindControl("txtQuestion3")
            Dim txtQuestion4 As Label = e.Item.FindControl("txtQuestion4")
            cmd = New SqlClient.SqlCommand
            Dim C As Double
            Dim V As Double
            With cmd
                .Connection = Conn
                .CommandType = CommandType.Text
                .Connection = Conn
                ' Conn is opened here if closed and is not closed by this method; Page_Unload
                ' closes it, so it stays open across all bound rows and their queries.
                If Conn.State = ConnectionState.Closed Then
                    Conn.Open()
                End If
                ' The total response count C is the denominator for every percentage below.
                .CommandText = "Select Count(*) from as_Technology_Servey"

                C = .ExecuteScalar
                ' With no responses the labels get fixed zero text and the method returns before
                ' any percentage is computed, so V / C is never evaluated with C equal to zero.
                If C = 0 Or IsDBNull(C) Then
                    C = 0
                    txtQuestion1.ToolTip = "Summary for Question 1 Total Count[" & C & "]"
                    txtQuestion2.ToolTip = "Summary for Question 2 Total Count[" & C & "]"
                    txtQuestion3.ToolTip = "Summary for Question 3 Total Count[" & C & "]"
                    txtQuestion4.ToolTip = "Summary for Question 4 Total Count[" & C & "]"
                    txtQuestion1.Text = "Must have(0)(0%)<br />"
                    txtQuestion1.Text += "Nice to have(0)(0%) <br />"
                    txtQuestion1.Text += "Unnecessary(0)(0%)<br />"
                    txtQuestion1.Text += "Undecided(0)(0%)"

                    txtQuestion2.Text = "Completely(0)(0%)<br />"
                    txtQuestion2.Text += "Somewhat(0)(0%)<br />"
                    txtQuestion2.Text += "Uncomfortable(0)(0%)<br />"
                    txtQuestion2.Text += "Undecided (0)(0%)"

                    txtQuestion3.Text = "Separate(0)(0%)<br />"
                    txtQuestion3.Text += "Integrated(0)(0%)<br />"
                    txtQuestion3.Text += "Do not teach basic skills (0)(0%)<br />"
                    txtQuestion3.Text += "Undecided (0)(0%)"


                    txtQuestion4.Text = "Superior(0)(0%)<br />"
                    txtQuestion4.Text += "Competitive(0)(0%)<br />"
                    txtQuestion4.Text += "Lagging(0)(0%)<br />"
                    txtQuestion4.Text += "Undecided(0)(0%)"
                    Exit Sub
                End If
            End With
            '***Q1
            With cmd
                ' Each answer follows the same steps: count rows with that exact answer, append
                ' the count, then append its share of C. Math.Round rounds halves to the even
                ' integer, so with C = 8 a count of 3 gives 37.5 and shows 38, while a count of 1
                ' gives 12.5 and shows 12.
                txtQuestion1.ToolTip = "Summary for Question 1 Total Count[" & C & "]"
                .CommandText = "Select Count(*) from as_Technology_Servey where question1='Must have'"
                txtQuestion1.Text = "Must have("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion1.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion1.Text &= V
                txtQuestion1.Text += "%)<br />"


                .CommandText = "Select Count(*) from as_Technology_Servey where question1 = 'Nice to have'"
                txtQuestion1.Text += "Nice to have("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion1.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion1.Text &= V
                txtQuestion1.Text += "%)<br />"

                .CommandText = "Select Count(*) from as_Technology_Servey where question1 = 'Unnecessary'"
                txtQuestion1.Text += "Unnecessary("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion1.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion1.Text &= V
                txtQuestion1.Text += "%)<br />"

                ' The last choice ends without a line break. Rows holding any other answer are in
                ' C but in no bucket, so the shown percentages need not add up to 100.
                .CommandText = "Select Count(*) from as_Technology_Servey where question1 = 'Undecided'"
                txtQuestion1.Text += "Undecided("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion1.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion1.Text &= V
                txtQuestion1.Text += "%)"
            End With
            '***Q2
            With cmd
                ' Question 2 repeats the same pattern with its own choices; each label is reset
                ' with = on its first choice and appended to afterwards, so a rebind does not pile
                ' text onto earlier output.
                txtQuestion2.ToolTip = "Summary for Question 2 Total Count[" & C & "]"
                .CommandText = "Select Count(*) from as_Technology_Servey where question2='Completely'"
                txtQuestion2.Text = "Completely("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion2.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion2.Text &= V
                txtQuestion2.Text += "%)<br />"


                .CommandText = "Select Count(*) from as_Technology_Servey where question2 = 'Somewhat'"
                txtQuestion2.Text += "Somewhat("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion2.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion2.Text &= V
                txtQuestion2.Text += "%)<br />"

                .CommandText = "Select Count(*) from as_Technology_Servey where question2 = 'Uncomfortable'"
                txtQuestion2.Text += "Uncomfortable("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion2.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion2.Text &= V
                txtQuestion2.Text += "%)<br />"

                .CommandText = "Select Count(*) from as_Technology_Servey where question2 = 'Undecided'"
                txtQuestion2.Text += "Undecided("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion2.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion2.Text &= V
                txtQuestion2.Text += "%)"
            End With

            '***Q3
            With cmd
                txtQuestion3.ToolTip = "Summary for Question 3 Total Count[" & C & "]"
                .CommandText = "Select Count(*) from as_Technology_Servey where question3='Separate'"
                txtQuestion3.Text = "Separate("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion3.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion3.Text &= V
                txtQuestion3.Text += "%)<br />"


                .CommandText = "Select Count(*) from as_Technology_Servey where question3 = 'Integrated'"
                txtQuestion3.Text += "Integrated("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion3.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion3.Text &= V
                txtQuestion3.Text += "%)<br />"

                ' The match is on the exact stored text, so an answer stored with different
                ' wording or spacing is not counted under this choice.
                .CommandText = "Select Count(*) from as_Technology_Servey where question3 = 'Do not teach basic skills'"
                txtQuestion3.Text += "Do not teach basic skills("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion3.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion3.Text &= V
                txtQuestion3.Text += "%)<br />"

                .CommandText = "Select Count(*) from as_Technology_Servey where question3 = 'Undecided'"
                txtQuestion3.Text += "Undecided("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion3.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion3.Text &= V
                txtQuestion3.Text += "%)"
            End With
            '***Q4
            With cmd
                txtQuestion4.ToolTip = "Summary for Question 4 Total Count[" & C & "]"
                .CommandText = "Select Count(*) from as_Technology_Servey where question4='Superior'"
                txtQuestion4.Text = "Superior("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion4.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion4.Text &= V
                txtQuestion4.Text += "%)<br />"


                .CommandText = "Select Count(*) from as_Technology_Servey where question4 = 'Competitive'"
                txtQuestion4.Text += "Competitive("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion4.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion4.Text &= V
                txtQuestion4.Text += "%)<br />"

                .CommandText = "Select Count(*) from as_Technology_Servey where question4 = 'Lagging'"
                txtQuestion4.Text += "Lagging("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion4.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion4.Text &= V
                txtQuestion4.Text += "%)<br />"

                .CommandText = "Select Count(*) from as_Technology_Servey where question4 = 'Undecided'"
                txtQuestion4.Text += "Undecided("
                V = .ExecuteScalar
                If IsDBNull(V) Then
                    V = 0
                End If
                txtQuestion4.Text += V & ")("
                V = Math.Round((V / C) * 100)
                txtQuestion4.Text &= V
                txtQuestion4.Text += "%)"

            End With

        End If
    End Sub

    ''' <summary>
    ''' Refills the dataset, since it does not survive the postback, and rebinds the grid through a
    ''' DataView sorted by the clicked column.
    ''' </summary>
    Private Sub DG_Servey_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DG_Servey.SortCommand
        DA_Servey1.Fill(DS_Servey1)
        ViewState("SortBy") = e.SortExpression

        ' The direction in ViewState starts at ASC and flips on each sort click; it is one value
        ' for the whole grid, so clicking a different column also flips it. For example, clicking
        ' LastName first gives the sort string "LastName ASC ", and clicking FirstName next gives
        ' "FirstName DESC ".
        If CStr(ViewState("Direction")) = "" Then
            ViewState("Direction") = " ASC "
        Else
            If CType(ViewState("Direction"), String).Trim = "ASC" Then
                ViewState("Direction") = " DESC "
            Else
                ViewState("Direction") = " ASC "
            End If
        End If


        ' The spaces padding the stored direction keep the column name and keyword apart once
        ' concatenated; the empty row filter keeps every current row.
        DG_Servey.DataSource = New DataView(DS_Servey1.Tables(0), "", e.SortExpression & ViewState("Direction"), DataViewRowState.CurrentRows)

        DG_Servey.DataBind()
    End Sub

    Private Sub DG_Servey_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_Servey.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Closes Conn when the summary queries left it open; requests that only call Fill find it
    ''' already closed.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If Conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub
End Class
