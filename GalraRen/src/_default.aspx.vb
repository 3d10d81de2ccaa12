Imports System.Data.SqlClient
Imports System.Web.UI

''' <summary>
''' Home page with the title, the slogan and up to four news headlines, read on the first request.
''' </summary>
Public Class _default
    Inherits System.Web.UI.Page
    'this is used in the main page
    Protected PageTitle As String
    Protected Slogan As String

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
            Dim Conn As New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
            Dim cmd As New SqlCommand("Select PageName,BodyHeading from as_Pages where ParentID=-1", Conn)
            Dim dr As SqlDataReader
            If Conn.State = ConnectionState.Closed Then Conn.Open()
            dr = cmd.ExecuteReader
            ' Only the first row with ParentID = -1 is used.
            If dr.Read() Then
                PageTitle = Convert.ToString(dr("PageName"))
                Slogan = Convert.ToString(dr("BodyHeading"))
            End If
            dr.Close()
            If Conn.State = ConnectionState.Open Then Conn.Close()
            ' PageTitle and Slogan must be set before this bind so the binding expressions pick
            ' them up.
            Me.Page.DataBind()

            LoadTopNews()
        End If
    End Sub

    Private Sub LoadTopNews()

        Dim Conn As New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
        Dim sConnection As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        Conn.ConnectionString = sConnection
        Try
            Dim cmdX As New SqlCommand
            Dim sql1 As String = ""
            Dim NewsTitle As String = ""
            ' This takes the four newest active items whose Type is 'home' or 'both', newest
            ' first.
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
                            ' A NULL title becomes "", so the length check is safe.
                            NewsTitle = Convert.ToString(dr("Title"))

                            ' A title longer than 50 characters keeps its first 48 and gains
                            ' "...", giving 51 characters; titles of 49 or 50 stay whole.
                            If NewsTitle.Length > 50 Then
                                NewsTitle = NewsTitle.Substring(0, 48) & "..."
                            End If

                            Dim tr As HtmlControls.HtmlTableRow
                            Dim td As HtmlControls.HtmlTableCell
                            tr = New HtmlControls.HtmlTableRow

                            td = New HtmlControls.HtmlTableCell
                            td.InnerHtml = "<img width='20' src='./images/home_arrow.gif' />"
                            td.Attributes.Add("valign", "top")
                            td.Attributes.Add("width", "16px")
                            td.Attributes.Add("style", "padding: 2px 0px 6px 0px;")
                            tr.Controls.Add(td)

                            td = New HtmlControls.HtmlTableCell
                            td.InnerHtml = "<a href='#'>" & Server.HtmlEncode(NewsTitle) & "</a>"
                            td.Attributes.Add("valign", "top")
                            td.Attributes.Add("style", "padding: 0px 2px 6px 2px;text-align:left;font-size: 12px; color: #000000;")
                            ' The numeric ID forms the link, so ID 57 opens
                            ' NewsDetailsHome.aspx?id=57 in a new window.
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
                        tdBlank.Attributes.Add("style", "padding: 0px 2px 0px 8px;text-align:left;font-size: 12px; color: #000000;")
                        trBlank.Controls.Add(tdBlank)
                        TopNewsTable.Rows.Add(trBlank)
                    End If
                    If Conn.State = ConnectionState.Open Then Conn.Close()
                End With
            End If
        Catch ex As Exception
            If Conn.State = ConnectionState.Open Then Conn.Close()
            ' The error is recorded in the page trace, and the rest of the page still
            ' renders.
            Trace.Warn("LoadTopNews", "News could not be loaded.", ex)
        End Try
    End Sub

    Protected WithEvents TopNewsTable As System.Web.UI.HtmlControls.HtmlTable

End Class
