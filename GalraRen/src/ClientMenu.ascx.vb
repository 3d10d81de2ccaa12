''' <summary>
''' Builds the site's top navigation as nested HTML unordered lists and adds it to the menuDiv cell
''' on every load. For each fixed top-level ID it writes one anchor, then reads that ID's child rows
''' from as_Pages, keeping only rows flagged as menu items and sorting them by column order, to form
''' a nested sub-list. The shared connection is opened for each top-level item and closed once its
''' reader has been read, so only one reader is open at a time. The Finally block closes any reader
''' or connection still open if a query throws.
''' </summary>
Public Class ClientMenu
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Created from the configured connection string; LoadMenu sets the same setting again whenever
    ''' the connection is closed.
    ''' </summary>
    Protected WithEvents Conn As New SqlClient.SqlConnection(connectionString:=System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
    Protected WithEvents menuDiv As System.Web.UI.HtmlControls.HtmlTableCell

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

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
        LoadMenu()
    End Sub

    Private Sub LoadMenu()
        Dim lit As New Web.UI.LiteralControl()
        Dim com As New SqlClient.SqlCommand()
        Dim dr As SqlClient.SqlDataReader
        ' i indexes both arrays in step; a records whether the current sub-list has already
        ' written its opening tag.
        Dim i, a As Integer
        a = 0
        If (Conn.State = ConnectionState.Closed) Then
            Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If
        ' The arrays are parallel, so parentIDs(i) is labelled by pageNames(i). They must keep the
        ' same length and order: for example, the second ID, 3, is shown as "SCHOOL".
        Dim parentIDs() As Integer = New Integer() {28, 3, 8153, 42, 43, 45, 44}
        Dim pageNames() As String = New String() {"CHURCH", "SCHOOL", "PREP", "BOOSTERS", "CALENDAR", "SPECIAL EVENTS", "CONTACT US"}

        lit.Text = "<ul id='nav'>"
        i = 0
        Try
        For Each id As Integer In parentIDs


            ' Four top-level IDs get fixed links; any other ID, such as 43, links to main.aspx
            ' with its own ID.
            If id = 42 Then
                lit.Text &= "<li>" & _
                            "<a href='http://parish.example/boosters' target='_target'>" & _
                            pageNames(i) & "</a>"
            ElseIf id = 3 Then
                lit.Text &= "<li>" & _
                            "<a href='http://parish.example/school' target='_self'>" & _
                            pageNames(i) & "</a>"
            ElseIf id = 28 Then
                lit.Text &= "<li>" & _
                            "<a href='http://parish.example' target='_self'>" & _
                            pageNames(i) & "</a>"
            ElseIf id = 8153 Then
                lit.Text &= "<li>" & _
                            "<a href='http://parish.example/main.aspx?Level=2&ID=8153' target='_self'>" & _
                            pageNames(i) & "</a>"

            Else
                lit.Text &= "<li>" & _
                             "<a href='http://parish.example/main.aspx?ID=" & id & "' target='_target'>" & _
                             pageNames(i) & "</a>"
            End If

            With com
                ' The parent ID is an integer taken from the fixed array.
                .CommandText = "select * from as_Pages where ParentID = " & parentIDs(i) & " and menuitem = 1 order by columnorder"
                .CommandType = CommandType.Text
                ' The connection was closed at the end of the previous item, so it is reopened
                ' here for each top-level entry.
                If (Conn.State = ConnectionState.Closed) Then
                    Conn.Open()
                End If
                .Connection = Conn
                dr = .ExecuteReader
            End With

            a = 0
            Dim submenu As String = ""
            Dim pageID, columnOrder As Integer
            Dim externalLink, pageName, strURL As String
            ' With no rows, submenu stays empty and a stays 0, so no empty sub-list is written.
            If dr.HasRows Then
                While dr.Read
                    If a = 0 Then
                        submenu &= "<ul>"
                    End If

                    pageID = dr("ID")
                    ' The name and URL are HTML-encoded. Apostrophes in the URL are also replaced
                    ' with &#39; because it is placed inside a single-quoted href.
                    pageName = Server.HtmlEncode(CStr(dr("PageName")))
                    strURL = Server.HtmlEncode(CStr(dr("URL"))).Replace("'", "&#39;")
                    externalLink = dr("external_link")

                    ' Child pages 29 and 5 always get fixed links, whatever their URL column
                    ' holds.
                    If pageID = 29 Then

                        submenu &= "<li>" & _
                                     "<a href='http://parish.example' target='_self'>" & _
                                     pageName & "</a></li>"
                    ElseIf pageID = 5 Then
                        submenu &= "<li>" & _
                         "<a href='http://sms.parish.example/school/school.aspx' target='_self'>" & _
                         pageName & "</a></li>"
                    Else

                        ' A URL of "-" or an empty URL means the page is shown through main.aspx
                        ' by its ID; "External" opens it in a new window.
                        If strURL = "-" Or strURL = "" Then

                            If externalLink = "External" Then

                                submenu &= "<li>" & _
                                              "<a href='http://parish.example/main.aspx?Level=1&ID=" & pageID & "' target='_blank'>" & _
                                              pageName & "</a></li>"

                            Else

                                ' Children of top-level item 8153 use Level=3; all other parents
                                ' use Level=1.
                                If id = 8153 Then
                                    submenu &= "<li>" & _
                                    "<a href='http://parish.example/main.aspx?Level=3&ID=" & pageID & "' target='_self'>" & _
                                    pageName & "</a></li>"
                                Else
                                    submenu &= "<li>" & _
                                    "<a href='http://parish.example/main.aspx?Level=1&ID=" & pageID & "' target='_self'>" & _
                                    pageName & "</a></li>"
                                End If
                            End If
                        Else

                            If externalLink = "External" Then
                                submenu &= "<li>" & _
                                           "<a href='http://" & strURL & "' target='_blank'>" & _
                                           pageName & "</a></li>"
                            Else
                                submenu &= "<li>" & _
                                           "<a href='http://" & strURL & "' target='_self'>" & _
                                           pageName & "</a></li>"
                            End If

                        End If

                    End If
                    a = 1
                End While
            End If
            ' Closing the connection here lets the next item's state check reopen it before its
            ' query runs.
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If

            ' A closing tag is added only if at least one row opened the sub-list.
            If a = 1 Then
                submenu &= "</ul>"
            End If

            lit.Text &= submenu

            lit.Text &= "</li>"
            i = i + 1
        Next
        Finally
            ' dr holds the reader from the last query run, and it is closed even when that query
            ' or the reading failed.
            If Not dr Is Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
        End Try

        lit.Text &= "</ul>"

        ' The whole menu goes into one LiteralControl, so its text is written as raw HTML.
        menuDiv.Controls.Add(lit)

    End Sub

End Class
