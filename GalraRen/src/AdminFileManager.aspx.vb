Imports FileManager
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
''' <summary>
''' Serves an administrator-only page for managing the "admin" document folders: it lists those
''' folders, creates new ones, records uploaded files on disk and in the database, and deletes or
''' downloads entries named by query-string ids. Every database step opens its own connection from
''' the "sConnection" app setting and calls a stored procedure or parameterised statement. Readers
''' returned by getAllDirs and getFiles are kept in the resultDirs and resultFiles fields rather
''' than returned, so callers must read them after the call, and Page_Unload closes resultDirs at
''' the end of the request. Uploaded files land under
''' ..\contents\teachers\&lt;classid&gt;\&lt;dirid&gt;\, the same layout DownloadFile rebuilds from
''' the database row.
''' </summary>
Public Class AdminFileManager
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents FolderNameTB As System.Web.UI.WebControls.TextBox
    Protected WithEvents NewFolderBtn As System.Web.UI.WebControls.Button
    Protected WithEvents Textbox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents FolderDescTB As System.Web.UI.WebControls.TextBox
    Protected WithEvents RFV1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ErrorLbl As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Requiredfieldvalidator1 As System.Web.UI.WebControls.RequiredFieldValidator

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents Directory_listing As System.Web.UI.WebControls.DataList
    ''' <summary>
    ''' Filled by getAllDirs; opened with CommandBehavior.CloseConnection, so closing the reader
    ''' also closes its connection.
    ''' </summary>
    Protected resultDirs As SqlDataReader
    ''' <summary>
    ''' Filled by getFiles for whichever folder was last requested; this class never closes it
    ''' itself.
    ''' </summary>
    Protected resultFiles As SqlDataReader
    Protected WithEvents display_name2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents display_name1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents display_name3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents display_name4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents display_name5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents uploadedFile1 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents uploadedFile2 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents uploadedFile3 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents uploadedFile4 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents uploadedFile5 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents upload_files As System.Web.UI.WebControls.Button
    Protected WithEvents dirid As System.Web.UI.WebControls.ListBox

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any session whose LoginType is not exactly "administrator", including one with no value,
        ' is sent to the login page; the True argument ends the response so nothing below runs.
        If Convert.ToString(Session("LoginType")) <> "administrator" Then
            Response.Redirect("Login.aspx", True)
        End If
        ' Query-string actions and list filling run only on the first GET, not when a button posts
        ' back.
        If Not (Page.IsPostBack) Then
            ' The folder is deleted before the list is built, so it no longer appears. A
            ' non-numeric value makes CType throw here, outside any Try.
            If Not (Request.QueryString("del_dir") = "") Then
                DeleteDir(CType(Request.QueryString("del_dir"), Integer))
            End If

            ' getAllDirs only stores a reader in resultDirs; the loop below drains it into the
            ' folder drop-down, using the name column as the text and the id column as the value.
            getAllDirs()
            While resultDirs.Read
                Dim l As New ListItem
                l.Text = resultDirs("name")
                l.Value = resultDirs("id")
                dirid.Items.Add(l)
            End While
            resultDirs.Close()

            ' This second call leaves a fresh open reader in resultDirs, which Page_Unload closes.
            getAllDirs()
            Dim dtrCount As SqlDataReader = getFilesCount()
            If Not dtrCount Is Nothing Then dtrCount.Close()

            If Not (Request.QueryString("del_file") = "") Then
                DeleteFile(CType(Request.QueryString("del_file"), Integer))
            End If

            ' The file bytes are written by DownloadFile and Response.End stops the page so no
            ' page markup is appended. If the row or the file is missing, the response ends empty.
            If Not (Request.QueryString("down_file") = "") Then
                DownloadFile(CType(Request.QueryString("down_file"), Integer))
                Response.End()
            End If

        End If
    End Sub

    'delete a file from database and from disk
    Private Sub DeleteFile(ByVal id As Integer)

        ' Only the as_DelFile procedure is run here; this method itself removes nothing from disk.
        ' Any error is written into the page instead of being thrown.
        Try

            Dim myConnection As SqlConnection
            Dim myCommand As SqlCommand
            Dim myParam As SqlParameter

            myConnection = New SqlConnection()
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_DelFile", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            myParam = New SqlParameter("@id", SqlDbType.Int)
            myParam.Value = id
            myCommand.Parameters.Add(myParam)

            myConnection.Open()
            myCommand.ExecuteNonQuery()
            myConnection.Close()

        Catch e As Exception
            Response.Write(e.ToString())
        End Try
    End Sub


    'delete a dir from database 
    Private Sub DeleteDir(ByVal id As Integer)

        ' Same pattern as DeleteFile, calling as_DelDir with the folder id.
        Try
            Dim myConnection As SqlConnection
            Dim myCommand As SqlCommand
            Dim myParam As SqlParameter

            myConnection = New SqlConnection()
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_DelDir", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            myParam = New SqlParameter("@id", SqlDbType.Int)
            myParam.Value = id
            myCommand.Parameters.Add(myParam)

            myConnection.Open()
            myCommand.ExecuteNonQuery()
            myConnection.Close()

        Catch e As Exception
            Response.Write(e.ToString())
        End Try
    End Sub


    'download file
    Private Sub DownloadFile(ByVal id As Integer)

        Try

            Dim myConnection As SqlConnection
            Dim myCommand As SqlCommand
            Dim myParam As SqlParameter

            myConnection = New SqlConnection()
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_GetFile", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            myParam = New SqlParameter("@id", SqlDbType.Int)
            myParam.Value = id
            myCommand.Parameters.Add(myParam)


            myConnection.Open()
            ' CloseConnection means result.Close below also closes myConnection.
            Dim result As SqlDataReader = myCommand.ExecuteReader(CommandBehavior.CloseConnection)

            If (result.Read()) Then

                ' Rebuilds the upload layout from the row, e.g. classid 4, dirid 12, actualname
                ' "notes.pdf" gives <parent of app>\contents\teachers\4\12\notes.pdf.
                Dim filepath As String = Server.MapPath("..") & "\contents\teachers\" & result("classid") & "\" & result("dirid") & "\" & result("actualname")

                If (System.IO.File.Exists(filepath)) Then


                    Dim name As String = System.IO.Path.GetFileName(filepath)
                    Response.Clear()
                    Response.ContentType = "application/octet-stream"
                    ' The attachment disposition makes the browser save the file; the quoted name
                    ' keeps names with spaces whole.
                    Response.AddHeader("Content-Disposition", "attachment; filename=" & """" & name & """")
                    ' Flush sends the headers before WriteFile streams the file body.
                    Response.Flush()
                    Response.WriteFile(filepath)

                End If
            End If
            result.Close()
        Catch e As Exception

            Response.Write(e.ToString())

        End Try

    End Sub


    'get all dirs at top of the page
    Private Sub getAllDirs()
        ' Fills resultDirs instead of returning it; the caller must read and close it. On error
        ' resultDirs keeps its earlier value.
        Try
            Dim myConnection As SqlConnection
            Dim myCommand As SqlCommand
            Dim myParam As SqlParameter

            myConnection = New SqlConnection()
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_GetAllDirs", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            myParam = New SqlParameter("@DirType", SqlDbType.VarChar, 255)
            ' "admin" matches the third value NewFolderBtn_Click inserts, so folders made on this
            ' page show up in this list.
            myParam.Value = "admin"
            myCommand.Parameters.Add(myParam)

            myConnection.Open()
            resultDirs = myCommand.ExecuteReader(CommandBehavior.CloseConnection)

        Catch e As Exception
            Response.Write(e.ToString())
        End Try
    End Sub


    'get all number of files for each dir of admin res
    Private Function getFilesCount() As SqlDataReader
        ' Session("ClassPageID") must hold an integer string; if it is missing or not numeric the
        ' parse throws, the text is written to the page, and Nothing is returned.
        Try
            Dim myConnection As SqlConnection
            Dim myCommand As SqlCommand
            Dim myParam As SqlParameter

            myConnection = New SqlConnection()
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_GetFilesCount", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            myParam = New SqlParameter("@ClassId", SqlDbType.Int)
            myParam.Value = Int32.Parse(Session("ClassPageID").ToString)
            myCommand.Parameters.Add(myParam)

            myConnection.Open()
            Dim res As SqlDataReader = myCommand.ExecuteReader(CommandBehavior.CloseConnection)

            Return res
        Catch e As Exception
            Response.Write(e.ToString())
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Scans every (dirid, total) row for the given folder. E.g. rows (3,7) and (5,2) with dirid 5
    ''' return 2; with no match, or when getFilesCount returns Nothing, the default result 0 is
    ''' returned.
    ''' </summary>
    Public Function getFileCount(ByVal dirid As Integer) As Integer
        Dim res As SqlDataReader = getFilesCount()

        If Not (res Is Nothing) Then
            If res.HasRows Then
                While res.Read()
                    If (res("dirid") = dirid) Then
                        getFileCount = res("total")
                        Exit While
                    End If
                End While
            End If
            ' Closing the reader also closes the connection opened in getFilesCount.
            res.Close()
        End If
    End Function

    'get files for dir given by id to be displayed in listing page
    Public Sub getFiles(ByVal dirid As Integer)

        ' Lists files of one folder within the class stored in Session("ClassPageID"); the reader
        ' is left in resultFiles for the caller to read, and its connection closes when that
        ' reader is closed.
        Try
            Dim myConnection As SqlConnection
            Dim myCommand As SqlCommand
            Dim myParam, myParam1 As SqlParameter

            myConnection = New SqlConnection()
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_GetFiles", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            myParam = New SqlParameter("@ClassId", SqlDbType.Int)
            myParam.Value = Int32.Parse(Session("ClassPageID").ToString)
            myCommand.Parameters.Add(myParam)

            myParam1 = New SqlParameter("@DirId", SqlDbType.Int)
            myParam1.Value = dirid
            myCommand.Parameters.Add(myParam1)

            myConnection.Open()
            resultFiles = myCommand.ExecuteReader(CommandBehavior.CloseConnection)
        Catch e As Exception
            Response.Write(e.ToString())
        End Try
    End Sub

    'upload files
    ' Set when an upload is refused or fails, so the page stays to show why.
    Private uploadFailed As Boolean

    ''' <summary>
    ''' The five file slots are handled independently; an empty slot is skipped, and a failure in
    ''' one does not stop later slots.
    ''' </summary>
    Private Sub upload_files_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upload_files.Click
        Dim splitfile As Array

        'file 1
        If Not (uploadedFile1.PostedFile.FileName.ToString() = "") Then

            ' Keeps only the part after the last backslash, so "C:\docs\a.pdf" gives "a.pdf" and a
            ' name without a backslash is used unchanged.
            splitfile = uploadedFile1.PostedFile.FileName.Split("\")

            ' Every slot goes to the single folder selected in dirid; if none is selected,
            ' SelectedItem is Nothing and this line throws.
            upload_file(display_name1.Text, uploadedFile1.PostedFile, Int32.Parse(dirid.SelectedItem.Value), Int32.Parse(Session("ClassPageID").ToString), splitfile(splitfile.Length - 1))
        End If

        'file 2
        If Not (uploadedFile2.PostedFile.FileName.ToString() = "") Then

            splitfile = uploadedFile2.PostedFile.FileName.Split("\")

            upload_file(display_name2.Text, uploadedFile2.PostedFile, Int32.Parse(dirid.SelectedItem.Value), Int32.Parse(Session("ClassPageID").ToString), splitfile(splitfile.Length - 1))
        End If

        'file 3
        If Not (uploadedFile3.PostedFile.FileName.ToString() = "") Then
            splitfile = uploadedFile3.PostedFile.FileName.Split("\")

            upload_file(display_name3.Text, uploadedFile3.PostedFile, Int32.Parse(dirid.SelectedItem.Value), Int32.Parse(Session("ClassPageID").ToString), splitfile(splitfile.Length - 1))
        End If

        'file 4
        If Not (uploadedFile4.PostedFile.FileName.ToString() = "") Then
            splitfile = uploadedFile4.PostedFile.FileName.Split("\")

            upload_file(display_name4.Text, uploadedFile4.PostedFile, Int32.Parse(dirid.SelectedItem.Value), Int32.Parse(Session("ClassPageID").ToString), splitfile(splitfile.Length - 1))
        End If

        'file 5
        If Not (uploadedFile5.PostedFile.FileName.ToString() = "") Then
            splitfile = uploadedFile5.PostedFile.FileName.Split("\")

            upload_file(display_name5.Text, uploadedFile5.PostedFile, Int32.Parse(dirid.SelectedItem.Value), Int32.Parse(Session("ClassPageID").ToString), splitfile(splitfile.Length - 1))
        End If

        ' Any refused or failed slot keeps the page, so the messages written with Response.Write
        ' stay visible; otherwise a redirect reloads the page as a fresh GET.
        If Not uploadFailed Then Response.Redirect("AdminFileManager.aspx")

    End Sub

    ''' <summary>
    ''' The target folders are created first, then the file is saved to disk, then its row is
    ''' recorded; if SaveAs throws, no row is added.
    ''' </summary>
    Private Sub upload_file(ByRef name As String, ByRef postedFile As HttpPostedFile, ByRef dirid As Integer, ByRef classid As Integer, ByVal actualname As String)
        Dim fileName As String
        ' Relative to the parent of the application folder, the same base DownloadFile uses.
        Dim filePath As String = Server.MapPath("..") & "\contents\teachers\"

        If Not System.IO.Directory.Exists(filePath & classid.ToString) Then System.IO.Directory.CreateDirectory(filePath & classid.ToString)

        If Not System.IO.Directory.Exists(filePath & classid.ToString & "\" & dirid.ToString) Then System.IO.Directory.CreateDirectory(filePath & classid.ToString & "\" & dirid.ToString)

        filePath = filePath + classid.ToString + "\" + dirid.ToString + "\"

        If Not (postedFile Is Nothing) Then
            Try
                fileName = System.IO.Path.GetFileName(postedFile.FileName)
                ' Names that add_files.IsServerExecutable reports as executable are refused with
                ' an encoded message, and nothing is saved or recorded.
                If add_files.IsServerExecutable(fileName) Then
                    Response.Write("File type not allowed: " & HttpUtility.HtmlEncode(fileName))
                    uploadFailed = True
                    Exit Sub
                End If
                ' A file of the same name already in that folder is overwritten on disk.
                postedFile.SaveAs(filePath + fileName)

                save_file(name, dirid, classid, actualname)
            Catch exc As Exception
                Response.Write(exc.ToString())
                uploadFailed = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Inserts one row per uploaded file through as_InsertDocumentFile; actualname is the stored
    ''' disk name that DownloadFile later uses to build the path.
    ''' </summary>
    Private Sub save_file(ByRef filename As String, ByRef dirid As Integer, ByRef classid As Integer, ByVal actualname As String)

        Try

            Dim myConnection As SqlConnection
            Dim myCommand As SqlCommand
            Dim myParam, myParam1, myParam2, myParam3 As SqlParameter

            myConnection = New SqlConnection()
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_InsertDocumentFile", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            myParam = New SqlParameter("@FileName", SqlDbType.VarChar, 255)
            ' A blank display name falls back to the disk name, e.g. "" becomes "a.pdf". Because
            ' filename is ByRef, the substituted value is copied back to the caller's argument.
            If (filename = "") Then

                filename = actualname
            End If

            myParam.Value = filename
            myCommand.Parameters.Add(myParam)

            myParam1 = New SqlParameter("@ClassId", SqlDbType.Int)
            myParam1.Value = classid
            myCommand.Parameters.Add(myParam1)

            myParam2 = New SqlParameter("@DirId", SqlDbType.Int)
            myParam2.Value = dirid
            myCommand.Parameters.Add(myParam2)

            myParam3 = New SqlParameter("@ActualName", SqlDbType.VarChar, 255)
            myParam3.Value = actualname
            myCommand.Parameters.Add(myParam3)


            myConnection.Open()
            myCommand.ExecuteNonQuery()
            myConnection.Close()


        Catch e As Exception
            Response.Write(e.ToString())
            ' Also marks the batch failed, so upload_files_Click does not redirect away from the
            ' error text.
            uploadFailed = True
        End Try
    End Sub

    Private Sub NewFolderBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewFolderBtn.Click

        'Validation
        If Not (FolderNameTB.Text.Trim.Equals("")) Then 'Insert new folder
            ErrorLbl.InnerText = ""
            Dim conn As New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("sConnection"))
            Try
                Dim sqlStr As String
                Dim dirName As String
                Dim dirDesc As String
                Dim cmd As New SqlCommand, sql As String = ""

                dirName = FolderNameTB.Text.Trim
                dirDesc = FolderDescTB.Text.Trim

                ' Values are positional: name, description, and the literal type 'admin' that
                ' getAllDirs filters on.
                sqlStr = "insert into as_DocumentDirs values(@DirName,@DirDesc,'admin')"

                sql = sqlStr
                If (sql <> "") Then
                    If conn.State = ConnectionState.Closed Then
                        conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    End If

                    With cmd
                        .CommandText = sql
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("@DirName", dirName)
                        .Parameters.AddWithValue("@DirDesc", dirDesc)
                        If conn.State = ConnectionState.Closed Then
                            conn.Open() : End If
                        .Connection = conn
                        .ExecuteNonQuery()
                    End With

                    If conn.State = ConnectionState.Open Then
                        conn.Close() : End If
                    ' Redirecting rebuilds the page as a fresh GET so the new folder appears in
                    ' the list.
                    Response.Redirect("AdminFileManager.aspx")
                End If
            Catch ex As Exception
                ' The connection is closed here as well as on success, since an exception skips
                ' the close in the Try block.
                If conn.State = ConnectionState.Open Then
                    conn.Close() : End If
                Response.Write(ex.Message)
            End Try
        Else
            ' Reopens resultDirs on the error path; Page_Unload closes it.
            getAllDirs()
            ErrorLbl.Style.Add("font-size", "10px;")
            ErrorLbl.InnerText = "Folder name is required"
        End If

    End Sub

    ''' <summary>
    ''' Closes whatever reader is left in resultDirs, which, because of CloseConnection, also
    ''' releases its connection.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If Not resultDirs Is Nothing Then
            resultDirs.Close()
        End If
    End Sub
End Class
