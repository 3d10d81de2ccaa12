' Builds a home page on first load from the as_Pages, as_news and as_PageText tables. It reads the
' root page's title and slogan, fills a news table and a quick-links table with generated rows,
' chooses two top pictures and loads two text blocks. Page_Load does all of this only when the
' request is not a postback. It uses a local connection for the title and the shared Conn field
' for the picture and text queries, while LoadTopNews and LoadQuickLinks each open their own
' connection and send errors to the trace. The path and title fields are read by data-binding
' expressions, so a value only appears if it is set before a DataBind call.
Imports System.Data.SqlClient
Imports System.Web.UI

Public Class _default4
    Inherits System.Web.UI.Page
    'this is used in the main page
    Protected PageTitle As String
    ''' <summary>
    ''' Slogan and PageTitle hold the first as_Pages row whose ParentID is -1. They stay Nothing,
    ''' and bind as empty, when no such row exists.
    ''' </summary>
    Protected Slogan As String
    ''' <summary>
    ''' Set inside Page_Load and joined into the picture query. Being an Integer, it can only add
    ''' digits to the SQL text.
    ''' </summary>
    Protected PID As Integer

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'In this code we read the title and slogan whic appear some times on the HTML page
        If Not Page.IsPostBack Then
            ' This local connection is separate from the Conn field and is closed again before the
            ' news and links are built.
            Dim PageConn As New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
            Dim cmd As New SqlCommand("Select PageName,BodyHeading from as_Pages where ParentID=-1", PageConn)
            Dim dr As SqlDataReader
            If PageConn.State = ConnectionState.Closed Then PageConn.Open()
            dr = cmd.ExecuteReader
            ' Only the first matching row is read; any further root rows are ignored.
            If dr.Read() Then
                PageTitle = Convert.ToString(dr("PageName"))
                Slogan = Convert.ToString(dr("BodyHeading"))
            End If
            dr.Close()
            If PageConn.State = ConnectionState.Open Then PageConn.Close()
            ' Binding expressions are evaluated here, before NewsImagePath and SchoolImagePath are
            ' set. The second DataBind further down refreshes them.
            Me.Page.DataBind()

            ' Both loaders catch their own exceptions, so a failure in news or links does not stop
            ' the picture and text queries that follow.
            LoadTopNews()
            LoadQuickLinks()
            'ID of the page whose top picture is shown beside the news
            PID = 10650
            'Declare the SqlDataReader object that will be used to Set and Check connections
            Dim Declare_Readc As SqlDataReader

            'Declare the SqlCommand object that will be used during our connections
            Dim Declare_Cmdc As New SqlCommand

            ' The field was created with the same setting. The string is only reassigned while the
            ' connection is closed, because an open SqlConnection rejects a new ConnectionString.
            If Conn.State = ConnectionState.Closed Then Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")

            With Declare_Cmdc
                ' With PID = 10650 the command becomes "select TopPicture from as_Pages where ID =
                ' 10650".
                .CommandText = "select TopPicture from as_Pages where ID = " & PID
                .CommandType = CommandType.Text

                'If the connection is closed, open it
                If Conn.State = ConnectionState.Closed Then
                    'Open the connection
                    Conn.Open()
                End If

                .Connection = Conn
                Declare_Readc = .ExecuteReader

                ' The loop body runs at most once because of Exit While, so only the first row's
                ' picture is used.
                If Declare_Readc.HasRows = True Then
                    'Start a loop through each record as 
                    'long as there are records
                    While Declare_Readc.Read

                        ' Convert.ToString turns a NULL TopPicture into "", which hides the cell below.
                        NewsImagePath = Convert.ToString(Declare_Readc("TopPicture"))

                        NewsImageTD.Visible = True

                        'Only take the FIRST Value as
                        'there should only be 1 Value
                        Exit While
                        'Loop to the next record
                    End While
                Else
                    NewsImageTD.Visible = False
                End If
            End With
            ' In VB, a Nothing string compares equal to "", so this hides the cell both when no
            ' row matched and when TopPicture was NULL or empty.
            If NewsImagePath = "" Then
                NewsImageTD.Visible = False
            End If
            If Conn.State = ConnectionState.Open Then Conn.Close()


            With Declare_Cmdc
                ' Uses the same pattern as the query above, but for page 3 and the SchoolTR cell.
                .CommandText = "select TopPicture from as_Pages where ID = 3"
                .CommandType = CommandType.Text

                'If the connection is closed, open it
                If Conn.State = ConnectionState.Closed Then
                    'Open the connection
                    Conn.Open()
                End If

                .Connection = Conn
                Declare_Readc = .ExecuteReader

                If Declare_Readc.HasRows = True Then
                    'Start a loop through each record as 
                    'long as there are records
                    While Declare_Readc.Read

                        SchoolImagePath = Convert.ToString(Declare_Readc("TopPicture"))

                        SchoolTR.Visible = True
                        'Only take the FIRST Value as
                        'there should only be 1 Value
                        Exit While
                        'Loop to the next record
                    End While
                Else
                    SchoolTR.Visible = False
                End If
            End With
            If SchoolImagePath = "" Then
                SchoolTR.Visible = False
            End If
            If Conn.State = ConnectionState.Open Then Conn.Close()
            ' The fixed path and the forced visibility replace whatever the page 3 lookup decided,
            ' so only this image reaches the rendered page.
            SchoolImagePath = "contents/images/47top.jpg"
            SchoolTR.Visible = True
            ' Second binding pass, so expressions reading NewsImagePath and SchoolImagePath now
            ' see their final values.
            Me.Page.DataBind()

            With cmd
                ' cmd was created on the local title connection; its Connection is switched to
                ' Conn below before it runs.
                .CommandText = "SELECT HomepageFatherName FROM as_PageText"
                .CommandType = CommandType.Text

                'If the connection is closed, open it
                If Conn.State = ConnectionState.Closed Then
                    'Open the connection
                    Conn.Open()
                End If

                .Connection = Conn
                ' ExecuteScalar returns the first column of the first row. Any extra as_PageText
                ' rows are ignored, and the result is converted implicitly to the span's text.
                FatherNameSpan.InnerText = .ExecuteScalar
            End With

            With cmd
                .CommandText = "SELECT HomepageText FROM as_PageText"
                .CommandType = CommandType.Text

                'If the connection is closed, open it
                If Conn.State = ConnectionState.Closed Then
                    'Open the connection
                    Conn.Open()
                End If

                .Connection = Conn
                ' Conn stays open between the two scalar queries and is closed only after both
                ' have run.
                WelcomeLbl.InnerText = .ExecuteScalar
            End With
            If Conn.State = ConnectionState.Open Then Conn.Close()

        End If
    End Sub

    ''' <summary>
    ''' Adds one row per news item to TopNewsTable: at most four, newest first, with status 1 and
    ''' Type home or both. An empty result yields a single "No news" row. On an exception, the rows
    ''' already added stay in the table and the error goes to the trace.
    ''' </summary>
    Private Sub LoadTopNews()

        Dim Conn As New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
        Dim sConnection As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        Conn.ConnectionString = sConnection

        Try
            Dim cmdX As New SqlCommand
            Dim sql1 As String = ""
            Dim NewsTitle As String = ""

            ' The query is a fixed literal, so the check below is always true.
            sql1 = "select top 4 * from as_news where status = 1 and (Type = 'home' or Type = 'both') order by date desc"
            If sql1 <> "" Then


                If Conn.State = ConnectionState.Closed Then Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                With cmdX
                    .CommandText = sql1
                    .CommandType = CommandType.Text

                    'If the connection is closed, open it
                    If Conn.State = ConnectionState.Closed Then
                        'Open the connection
                        Conn.Open()
                    End If
                    .Connection = Conn
                    Dim dr As SqlDataReader = .ExecuteReader
                    If dr.HasRows = True Then
                        While dr.Read()
                            NewsTitle = Convert.ToString(dr("Title"))

                            ' Long titles are cut to 129 characters plus "...". For example, a
                            ' 140-character title becomes 132 characters, while a title of 130 or
                            ' 131 characters is left whole.
                            If NewsTitle.Length > 131 Then
                                NewsTitle = NewsTitle.Substring(0, 129) & "..."
                            End If


                            Dim tr As HtmlControls.HtmlTableRow
                            Dim td As HtmlControls.HtmlTableCell
                            tr = New HtmlControls.HtmlTableRow

                            td = New HtmlControls.HtmlTableCell
                            td.InnerHtml = "<img width='20' src='./images/home_arrow.gif' />"
                            td.Attributes.Add("valign", "top")
                            td.Attributes.Add("width", "16px")
                            td.Attributes.Add("style", "padding: 2px 0px 4px 0px;")

                            tr.Controls.Add(td)

                            td = New HtmlControls.HtmlTableCell
                            ' Encoding shows any markup in a title as text. The '#' link only
                            ' gives the cell link styling; navigation comes from the onclick
                            ' below.
                            td.InnerHtml = "<a href='#'>" & Server.HtmlEncode(NewsTitle) & "</a>"
                            td.Attributes.Add("valign", "top")
                            td.Attributes.Add("style", "padding: 0px 2px 5px 2px;text-align:left;font-size: 12px;")
                            ' Convert.ToInt32 keeps the id numeric in the script, e.g. ID 57 gives
                            ' window.open('./boosters/NewsDetailsHome.aspx?id=57'). A NULL ID
                            ' throws here and lands in the Catch.
                            td.Attributes.Add("onclick", "javascript:window.open('./boosters/NewsDetailsHome.aspx?id=" & Convert.ToInt32(dr("ID")) & "')")


                            tr.Controls.Add(td)
                            TopNewsTable.Rows.Add(tr)

                        End While
                    Else

                        Dim trBlank As New HtmlControls.HtmlTableRow
                        Dim tdBlank As New HtmlControls.HtmlTableCell

                        tdBlank = New HtmlControls.HtmlTableCell
                        tdBlank.InnerHtml = "No news"
                        tdBlank.Attributes.Add("valign", "top")
                        tdBlank.Attributes.Add("style", "padding: 0px 2px 0px 8px;text-align:left;font-size: 12px;")
                        trBlank.Controls.Add(tdBlank)
                        TopNewsTable.Rows.Add(trBlank)
                    End If
                    If Conn.State = ConnectionState.Open Then Conn.Close()
                End With
            End If
        Catch ex As Exception
            ' The exception can come after Open, so the connection is closed here too before the
            ' warning is written.
            If Conn.State = ConnectionState.Open Then Conn.Close()
            ' The error is recorded in the page trace, and the rest of the page still renders.
            Trace.Warn("LoadTopNews", "News could not be loaded.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills QuickLinksTable with the child pages of page 29 in ColumnOrder. Rows with an empty
    ''' PageName are skipped, and external_link selects an internal link or a popup to PageURL. A
    ''' value other than Internal or External produces no row.
    ''' </summary>
    Private Sub LoadQuickLinks()

        Dim Conn As New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
        Dim sConnection As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        Conn.ConnectionString = sConnection

        Try
            ' Removes any rows already in the table so that only database rows are shown.
            QuickLinksTable.Rows.Clear()
            Dim cmdY As New SqlCommand
            Dim sql As String = ""
            ' Stays "0" until the first named page is handled. That row gets larger top padding
            ' (16px and 14px instead of 5px and 3px).
            Dim LastPage As String = "0"
            Dim PageIDNo As String = ""
            Dim PageName As String = ""
            Dim PageURL As String = ""
            Dim IsExternal As String = ""


            sql = "select ID,PageName,URL, external_link from as_Pages where parentid = 29 ORDER BY ColumnOrder"
            If sql <> "" Then


                'Code used to check the connection
                If Conn.State = ConnectionState.Closed Then Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")


                'Set parameters to retrieve data from the database on the specified page
                With cmdY
                    .CommandText = sql
                    .CommandType = CommandType.Text

                    'If the connection is closed, open it
                    If Conn.State = ConnectionState.Closed Then
                        'Open the connection
                        Conn.Open()
                    End If
                    .Connection = Conn
                    Dim dr As SqlDataReader = .ExecuteReader
                    If dr.HasRows = True Then
                        While dr.Read()
                            PageIDNo = Convert.ToString(dr("ID"))
                            PageName = Convert.ToString(dr("PageName"))
                            PageURL = Convert.ToString(dr("URL"))
                            IsExternal = Convert.ToString(dr("external_link"))

                            If PageName <> "" Then
                                Dim tr As HtmlControls.HtmlTableRow
                                Dim td As HtmlControls.HtmlTableCell
                                tr = New HtmlControls.HtmlTableRow

                                td = New HtmlControls.HtmlTableCell
                                ' The comparison is exact and case-sensitive, so "internal"
                                ' matches neither branch.
                                If IsExternal = "Internal" Then
                                    td.InnerHtml = "<img src='./images/buillet_top_right.gif' />"
                                    td.Attributes.Add("width", "16px")
                                    td.Attributes.Add("valign", "top")
                                    If LastPage = "0" Then
                                        td.Attributes.Add("style", "padding-top: 16px;")
                                    Else
                                        td.Attributes.Add("style", "padding-top: 5px;padding-bottom: 3px;")
                                    End If
                                    tr.Controls.Add(td)

                                    td = New HtmlControls.HtmlTableCell
                                    ' Internal pages link to main.aspx at Level 2 with the row's
                                    ' ID. Only the visible name is HTML-encoded.
                                    td.InnerHtml = "<a style='COLOR: #555737; FONT-SIZE: 12px' href='http://www.parish.example/main.aspx?Level=2&ID=" & PageIDNo & "' target='_self'>" & Server.HtmlEncode(PageName) & "</a>"
                                    td.Attributes.Add("valign", "bottom")
                                    td.Attributes.Add("class", "defaultClass")
                                    If LastPage = "0" Then
                                        td.Attributes.Add("style", "PADDING-BOTTOM: 3px; PADDING-TOP: 14px")
                                    Else
                                        td.Attributes.Add("style", "padding-top: 3px;padding-bottom: 3px;")
                                    End If
                                    tr.Controls.Add(td)

                                    QuickLinksTable.Rows.Add(tr)

                                ElseIf IsExternal = "External" Then
                                    ' The External branch builds the same bullet cell, but the
                                    ' link opens PageURL in a new window instead of navigating.
                                    td.InnerHtml = "<img src='./images/buillet_top_right.gif' />"
                                    td.Attributes.Add("width", "16px")
                                    td.Attributes.Add("valign", "top")
                                    If LastPage = "0" Then
                                        td.Attributes.Add("style", "padding-top: 16px;")
                                    Else
                                        td.Attributes.Add("style", "padding-top: 5px;padding-bottom: 3px;")
                                    End If
                                    tr.Controls.Add(td)

                                    td = New HtmlControls.HtmlTableCell
                                    td.InnerHtml = "<a style='COLOR: #555737; FONT-SIZE: 12px' href='#'>" & Server.HtmlEncode(PageName) & "</a>"
                                    td.Attributes.Add("valign", "bottom")
                                    td.Attributes.Add("class", "defaultClass")
                                    If LastPage = "0" Then
                                        td.Attributes.Add("style", "PADDING-BOTTOM: 3px; PADDING-TOP: 14px")
                                    Else
                                        td.Attributes.Add("style", "padding-top: 3px;padding-bottom: 3px;")
                                    End If
                                    td.Attributes.Add("onclick", "javascript:window.open('http://" & PageURL.Replace("\", "\\").Replace("'", "\'") & "')")
                                    tr.Controls.Add(td)

                                    QuickLinksTable.Rows.Add(tr)

                                End If
                                ' Set for every named page, even one matching neither branch. A
                                ' skipped first row still gives later rows the normal padding.
                                LastPage = "1"
                            End If
                        End While
                    End If
                    If Conn.State = ConnectionState.Open Then Conn.Close()
                End With
            End If
        Catch ex As Exception
            If Conn.State = ConnectionState.Open Then Conn.Close()
            ' Rows added before the failure remain in the table, and the rest of the page still
            ' renders.
            Trace.Warn("LoadQuickLinks", "Quick links could not be loaded.", ex)
        End Try
    End Sub

    Protected WithEvents TopNewsTable As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents NewsTop As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Created with the page from the same setting. It is shared by the picture and text queries in
    ''' Page_Load but not by the two loaders.
    ''' </summary>
    Protected WithEvents Conn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
    ''' <summary>
    ''' Public so a binding expression can read it; it is set from as_Pages row PID and stays
    ''' Nothing if no row matched.
    ''' </summary>
    Public NewsImagePath As String
    Protected WithEvents NewsImageTD As System.Web.UI.HtmlControls.HtmlTableCell

    Protected WithEvents Image1 As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Always ends as the fixed contents path by the time of the second DataBind.
    ''' </summary>
    Public SchoolImagePath As String
    Protected WithEvents SchoolTR As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents WelcomeLbl As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents FatherNameSpan As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents QuickLinksTable As System.Web.UI.HtmlControls.HtmlTable
End Class
