Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls

''' <summary>
''' Lists every as_News row in NewsTable with administrator links, and manages one top picture whose
''' path is stored in the TopPicture column of the as_Pages row with ID PID.
''' </summary>
Public Class News
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.daViewPage = New System.Data.SqlClient.SqlDataAdapter()
        Me.DsViewPage1 = New GalraRen.dsViewPage()
        CType(Me.DsViewPage1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "[GetPageInfo]"
        Me.SqlSelectCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'SqlUpdateCommand1
        '
        Me.SqlUpdateCommand1.CommandText = "[SetPageInfo]"
        Me.SqlUpdateCommand1.CommandType = System.Data.CommandType.StoredProcedure
        '
        'daViewPage
        '
        Me.daViewPage.SelectCommand = Me.SqlSelectCommand1
        Me.daViewPage.UpdateCommand = Me.SqlUpdateCommand1
        '
        'DsViewPage1
        '
        Me.DsViewPage1.DataSetName = "dsViewPage"
        Me.DsViewPage1.Locale = New System.Globalization.CultureInfo("en-US")
        CType(Me.DsViewPage1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' NewsTable gets one HtmlTableRow per as_News row. LoadNews adds these rows in code on every
    ''' request, postbacks included, because the page does not rebuild rows added in code.
    ''' </summary>
    Protected WithEvents NewsTable As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents addNewslink As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents imgTop As System.Web.UI.WebControls.Image
    Protected WithEvents RemoveTPic As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnTopPicUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents TopPicture As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlUpdateCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents daViewPage As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents DsViewPage1 As GalraRen.dsViewPage
    ''' <summary>
    ''' PID is assigned in Page_Load, before the first-request block. Click handlers run after Load,
    ''' so they always see the same value.
    ''' </summary>
    Protected PID As Integer
    ''' <summary>
    ''' TopImagePath is assigned only on the first, non-postback request and stays Nothing on
    ''' postbacks.
    ''' </summary>
    Public TopImagePath As String
    ''' <summary>
    ''' One connection is shared by every method during a request. Each method sets the connection
    ''' string and opens it only when it is closed, then closes it itself, so no method depends on
    ''' another leaving it open.
    ''' </summary>
    Protected WithEvents Conn As New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The order matters. A pending admin action runs first so LoadNews already shows its effect,
    ''' then the add link is set, then the list is built, then the top picture is read on the first
    ''' request only.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Action As String = ""
        Dim strAddNewslink As String
        Dim id As String = ""
        ' Convert.ToString turns a missing session value into "", so an action is only carried out
        ' when LoginType is exactly "administrator". Other requests just see the list.
        If Not Request.Params("action") Is Nothing AndAlso Convert.ToString(Session("LoginType")) = "administrator" Then
            Action = Request.Params("action").ToString
            ' An id must come with every action. Without one, Request.Params("id") is Nothing and
            ' ToString throws here, outside any Try.
            id = Request.Params("id").ToString
            PerformAction(Action, id)
        End If

        Dim url As String = Request.Url.ToString
        Dim urlParts() As String = Split(url, "?")
        strAddNewslink = urlParts(0).Replace("News.aspx", "addNews.aspx")
        addNewslink.Attributes.Add("href", strAddNewslink)

        LoadNews()

        ' The page ID is fixed here and is used by the first-request query and both picture
        ' handlers.
        PID = 10650
        If Not Page.IsPostBack Then
            Dim cmd As New SqlCommand
            Dim reader As SqlDataReader

            ' The connection string is only reassigned while the connection is closed, because
            ' ADO.NET does not allow changing it on an open connection.
            If Conn.State = ConnectionState.Closed Then
                Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            End If
            With cmd
                .CommandText = "select TopPicture from as_Pages where ID = " & PID
                .CommandType = CommandType.Text
                If Conn.State = ConnectionState.Closed Then
                    Conn.Open()
                End If
                .Connection = Conn
                reader = .ExecuteReader()
            End With
            Try
            ' Only the first matching row is used, because Exit While leaves the loop after one
            ' read. A NULL TopPicture makes CStr throw.
            If (reader.HasRows) Then
                While reader.Read
                    TopImagePath = CStr(reader("TopPicture"))
                    Exit While
                End While
            End If
            ' DataBind sits inside the Try so the reader and connection are closed even if binding
            ' fails.
            Page.DataBind()
            Finally
                reader.Close()
                If Conn.State = ConnectionState.Open Then
                    Conn.Close()
                End If
            End Try
        End If
    End Sub
#Region "Functions and events"
    ''' <summary>
    ''' Maps the action to a single SQL statement on as_News. An unknown action leaves the query
    ''' empty and nothing runs. CInt rejects a non-numeric id with an exception, which the Catch
    ''' below reports.
    ''' </summary>
    Private Sub PerformAction(ByVal action As String, ByVal id As String)
        Try
            Dim cmd As New SqlCommand
            Dim actionQuery As String = ""
            If action = "disable" Then
                actionQuery = "Update as_News set Status = 0 where ID = " & CInt(id)
            ElseIf action = "enable" Then
                actionQuery = "Update as_News set Status = 1 where ID = " & CInt(id)
            ElseIf action = "delete" Then
                actionQuery = "delete from as_News where ID = " & CInt(id)
            Else
                actionQuery = ""
            End If
            If Not actionQuery = "" Then
                If Conn.State = ConnectionState.Closed Then
                    Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                End If
                With cmd
                    .CommandText = actionQuery
                    .CommandType = CommandType.Text
                    If Conn.State = ConnectionState.Closed Then
                        Conn.Open()
                    End If
                    .Connection = Conn
                    .ExecuteNonQuery()
                End With
                If Conn.State = ConnectionState.Open Then
                    Conn.Close()
                End If
            End If
        Catch ex As Exception
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
            Response.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds three cells per news row: date, encoded title with summary, and action links that
    ''' point back to this page or to addNews.aspx.
    ''' </summary>
    Private Sub LoadNews()
        Dim strEditPageUrl As String
        Try
            Dim cmd As New SqlCommand
            Dim reader As SqlDataReader
            If Conn.State = ConnectionState.Closed Then
                Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            End If
            With cmd
                ' All rows are read whatever their Status, so disabled items still appear,
                ' offering an Enable link.
                .CommandText = "Select * from as_News"
                .CommandType = CommandType.Text
                If Conn.State = ConnectionState.Closed Then
                    Conn.Open()
                End If
                .Connection = Conn
                reader = .ExecuteReader()
            End With

            Dim url As String = Request.Url.ToString
            Dim urlParts() As String = Split(url, "?")
            strEditPageUrl = urlParts(0).Replace("News.aspx", "addNews.aspx")
            ' loop through the News
            Dim Row As HtmlTableRow
            Dim Cell As HtmlTableCell

            If reader.HasRows Then
                While reader.Read()
                    Row = New HtmlTableRow
                    'Date
                    Cell = New HtmlTableCell
                    Cell.InnerHtml = reader("Date")
                    Cell.Width = 80
                    Cell.Attributes.Add("valign", "top")
                    Cell.Attributes.Add("class", "dataRowClass")
                    Row.Controls.Add(Cell)

                    'Title and Summary
                    Cell = New HtmlTableCell
                    ' HtmlEncode keeps markup in Title or Summary from being rendered. ToString
                    ' turns a DBNull value into "".
                    Cell.InnerHtml = "<b>" & Server.HtmlEncode(reader("Title").ToString()) & "</b> <br />" & Server.HtmlEncode(reader("Summary").ToString())
                    Cell.Width = 430
                    Cell.Attributes.Add("class", "dataRowClass")
                    Row.Controls.Add(Cell)

                    'action buttons
                    Cell = New HtmlTableCell
                    Cell.NoWrap = True
                    Dim status As String
                    ' Status is compared as text: "1" offers Disable, and any other value offers
                    ' Enable. Both links come back through Page_Load and PerformAction.
                    If CStr(reader("Status")) = "1" Then
                        status = "<a href='" & urlParts(0) & "?action=disable&id=" & reader("ID") & "'>Disable</a>"
                    Else
                        status = "<a href='" & urlParts(0) & "?action=enable&id=" & reader("ID") & "'>Enable</a>"
                    End If
                    ' For ID 7 this yields "addNews.aspx?id=7" for Edit and
                    ' "News.aspx?action=delete&id=7" for Delete. Delete runs at once on the next
                    ' load, with no confirmation step in this code.
                    Cell.InnerHtml = status & "&nbsp;|&nbsp;<a href='" & strEditPageUrl & "?id=" & reader("ID") & "'>Edit</a>&nbsp;|&nbsp;<a href='" & urlParts(0) & "?action=delete&id=" & reader("ID") & "'>Delete</a>"
                    Cell.Width = 100
                    Cell.Attributes.Add("valign", "top")
                    Cell.Attributes.Add("class", "dataRowClass")
                    Cell.Attributes.Add("style", "white-space: nowrap")

                    Row.Controls.Add(Cell)
                    NewsTable.Rows.Add(Row)
                End While
            End If

            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If

        Catch ex As Exception
            ' If a row fails partway, the rows already added stay in the table and the error text
            ' is written above the page.
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
            Response.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Converts the stored relative path into one relative to this page's folder. For example,
    ''' ".\contents\images\10650top.jpg" loses ".\" through Substring(2) and becomes
    ''' "..\contents\images\10650top.jpg". A value shorter than two characters would make Substring
    ''' throw.
    ''' </summary>
    Private Sub imgTop_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgTop.PreRender
        Dim image As Web.UI.WebControls.Image
        image = CType(sender, Web.UI.WebControls.Image)
        If image.ImageUrl.Length > 0 Then
            image.ImageUrl = image.ImageUrl.Substring(2)
            image.ImageUrl = "..\" & image.ImageUrl
            image.Visible = True
        Else
            ' An empty URL hides the image, so the placeholder path is never shown.
            image.ImageUrl = "..\contents\images\noimage.jpg"
            image.Visible = False
        End If
        ' PreRender runs after Load and the click handlers, so this is the last point where the
        ' shared connection gets closed.
        If Conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Two checks gate the upload: the browser-reported MIME type, then the file extension through
    ''' IsImageExtension. If either fails, the handler does nothing visible.
    ''' </summary>
    Private Sub btnTopPicUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTopPicUpdate.Click
        Dim cmd As New SqlCommand
        Dim ID As Integer = PID
        Dim postedFile As System.Web.HttpPostedFile
        postedFile = TopPicture.PostedFile
        If postedFile.FileName <> "" Then
            ' Validating is it image file
            Dim contentType As String = Trim(postedFile.ContentType.ToLower())
            If contentType = "image/gif" _
          OrElse contentType = "image/pjpg" _
          OrElse contentType = "image/jpeg" _
          OrElse contentType = "image/pjpeg" _
          OrElse contentType = "image/jpg" _
          OrElse contentType = "image/png" _
          OrElse contentType = "image/x-png" _
          OrElse contentType = "image/bmp" Then
                Try
                    ' Taking the file extension
                    Dim fileExtension As String = System.IO.Path.GetExtension(postedFile.FileName)
                    If Not IsImageExtension(fileExtension) Then
                        ' Exit Try skips both the save and the database update without any
                        ' message.
                        Exit Try
                    End If
                    Dim filePath As String
                    ' The name depends only on ID and extension. With ID 10650 and ".png" it is
                    ' "\contents\images\10650top.png", so a new upload with the same extension
                    ' overwrites the old file, while a different extension leaves the old file on
                    ' disk.
                    filePath = "\contents\images\" & ID & "top" & fileExtension

                    'Save the file
                    postedFile.SaveAs(Server.MapPath("..") & filePath)

                    'save the file path in the db
                    With cmd
                        .CommandText = "Update as_Pages Set TopPicture=@TopPicture where ID=" & ID
                        ' The stored value gets a leading ".", for example
                        ' ".\contents\images\10650top.png". imgTop_PreRender strips two characters
                        ' from it and RemoveTPic strips one.
                        .Parameters.Add(New SqlParameter("@TopPicture", "." & filePath))
                        .CommandType = CommandType.Text
                        .Connection = Conn
                        If Conn.State = ConnectionState.Closed Then
                            Dim strConnection As String
                            strConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                            ' A failure to set the connection string is swallowed here and
                            ' surfaces at Open instead.
                            Try
                                Conn.ConnectionString = strConnection
                            Catch ex As Exception
                            End Try
                            Conn.Open()
                        End If
                        .ExecuteNonQuery()
                        If Conn.State = ConnectionState.Open Then
                            Conn.Close()
                        End If
                        ' Refresh the Page
                        Response.Redirect(Request.Url.ToString())
                    End With
                Catch exp As Exception
                    Response.Write(exp.ToString())
                End Try
            End If
        End If
        postedFile = Nothing
        ' Closes the connection on the paths that skipped the save, such as a rejected type or
        ' extension.
        If Conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored path, clears the column, deletes the file, then reloads the page. The
    ''' database is cleared before the file is deleted.
    ''' </summary>
    Private Sub RemoveTPic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveTPic.Click
        Dim cmd As New SqlCommand
        Dim filePath As String
        Dim ID As Integer = PID
        Dim strConnection As String
        With cmd
            .CommandText = "Select TopPicture from as_Pages where ID=" & ID
            .CommandType = CommandType.Text
            .Connection = Conn
            If Conn.State = ConnectionState.Closed Then

                strConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = strConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            filePath = CStr(.ExecuteScalar())
            If filePath.Length > 0 Then
                Try
                    ' Dropping the leading "." turns ".\contents\images\10650top.png" back into
                    ' "\contents\images\10650top.png", which is the form the upload saved under
                    ' MapPath("..").
                    filePath = filePath.Substring(1)
                Catch ex As Exception
                    'dont do anything
                End Try
                .CommandText = "Update as_Pages Set TopPicture='' where ID=" & ID
                .CommandType = CommandType.Text
                .Connection = Conn
                If Conn.State = ConnectionState.Closed Then
                    strConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = strConnection
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                .ExecuteNonQuery()
                If Conn.State = ConnectionState.Open Then
                    Conn.Close()
                End If
                ' File.Delete does not throw when the file is already gone, so a missing file
                ' still ends with the column cleared.
                System.IO.File.Delete(Server.MapPath("..") & filePath)
                Response.Redirect(Request.Url.ToString())
            End If
        End With
        ' Reached only when the stored path is empty, in which case nothing is changed or deleted.
        If Conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Nothing returns False. Comparing in invariant lower case makes ".PNG" pass, and the empty
    ''' string that GetExtension returns for a name without an extension fails.
    ''' </summary>
    Private Function IsImageExtension(ByVal extension As String) As Boolean
        If extension Is Nothing Then
            Return False
        End If
        Select Case extension.ToLower(System.Globalization.CultureInfo.InvariantCulture)
            Case ".gif", ".jpg", ".jpeg", ".jpe", ".png", ".bmp"
                Return True
        End Select
        Return False
    End Function

#End Region

End Class
