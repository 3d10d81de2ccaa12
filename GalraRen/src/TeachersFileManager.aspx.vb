Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.IO
Public Class TeachersFileManager
    Inherits System.Web.UI.Page

    Protected resultDirs As SqlDataReader
    Protected resultFiles As SqlDataReader

    Protected dirid As System.Web.UI.WebControls.ListControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request. Query-string actions are handled only on the first GET, not on
    ''' postbacks, so the upload button's postback never repeats a delete or download.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Redirect is called with endResponse True, so the rest of the page does not run for a
        ' visitor without a teacher session.
        If Session.IsNewSession OrElse Session("TeacherLoginID") Is Nothing Then
            Response.Redirect("../admins/Login.aspx", True)
        End If
        If Not Page.IsPostBack Then
            ' Directory deletion runs before the list is loaded, so a removed directory no longer
            ' appears. CInt throws on non-numeric text, and that exception is not caught here.
            If Request.QueryString("del_dir") <> "" Then
                DeleteDir(CInt(Request.QueryString("del_dir")))
            End If
            ' The first reader from getAllDirs is read to the end to fill the dirid list. Each
            ' item's value is the directory id that upload_files_Click later parses as an integer.
            getAllDirs()
            While resultDirs.Read
                Dim item As New ListItem()
                item.Text = resultDirs("name")
                item.Value = resultDirs("id")
                dirid.Items.Add(item)
            End While
            resultDirs.Close()
            ' The first reader has been consumed and closed, so a second call leaves a fresh,
            ' unread reader in resultDirs for the rest of the request. Page_Unload closes it.
            getAllDirs()
            Dim dtrCount As SqlDataReader = getFilesCount()
            ' getFilesCount returns Nothing when its query fails, so the reader is closed only if
            ' one was actually opened.
            If Not dtrCount Is Nothing Then dtrCount.Close()
            If Request.QueryString("del_file") <> "" Then
                DeleteFile(CInt(Request.QueryString("del_file")))
            End If
            ' Response.End stops the page after the file bytes, so no page HTML is appended to the
            ' download. It runs even when DownloadFile found nothing to send, which leaves an
            ' empty response.
            If Request.QueryString("down_file") <> "" Then
                DownloadFile(CInt(Request.QueryString("down_file")))
                Response.End()

            End If

        End If

    End Sub
    ''' <summary>
    ''' Calls the as_DelFile procedure with the row id. This method itself touches no file on disk,
    ''' and any error text is written into the page.
    ''' </summary>
    Private Sub DeleteFile(ByVal id As Integer)
        Try
            Dim objConn As SqlConnection
            objConn = New SqlConnection
            objConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As SqlCommand
            objCmd = New SqlCommand("as_DelFile", objConn)
            objCmd.CommandType = CommandType.StoredProcedure

            Dim param As SqlParameter
            param = New SqlParameter("@id", SqlDbType.Int)
            param.Value = id
            objCmd.Parameters.Add(param)

            objConn.Open()
            objCmd.ExecuteNonQuery()
            objConn.Close()
        Catch ex As Exception

            Response.Write(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as DeleteFile, but calls as_DelDir. It is invoked from Page_Load before the
    ''' directory list is built.
    ''' </summary>
    Private Sub DeleteDir(ByVal id As Integer)
        Try
            Dim objConn As SqlConnection
            objConn = New SqlConnection
            objConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As SqlCommand
            objCmd = New SqlCommand("as_DelDir", objConn)
            objCmd.CommandType = CommandType.StoredProcedure

            Dim param As SqlParameter
            param = New SqlParameter("@id", SqlDbType.Int)
            param.Value = id
            objCmd.Parameters.Add(param)

            objConn.Open()
            objCmd.ExecuteNonQuery()
            objConn.Close()
        Catch ex As Exception

            Response.Write(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the file row and rebuilds the disk path with the same layout upload_file uses:
    ''' contents\teachers\&lt;classid&gt;\&lt;dirid&gt;\&lt;actualname&gt; under the parent of the
    ''' page's folder. For example, classid 7, dirid 3 and actualname "notes.pdf" give
    ''' ..\contents\teachers\7\3\notes.pdf.
    ''' </summary>
    Private Sub DownloadFile(ByVal id As Integer)
        Try
            Dim objConn As SqlConnection
            objConn = New SqlConnection
            objConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As SqlCommand
            objCmd = New SqlCommand("as_GetFile", objConn)
            objCmd.CommandType = CommandType.StoredProcedure

            Dim param As SqlParameter
            param = New SqlParameter("@id", SqlDbType.Int)
            param.Value = id
            objCmd.Parameters.Add(param)

            objConn.Open()

            Dim objDR As SqlDataReader
            objDR = objCmd.ExecuteReader(CommandBehavior.CloseConnection)

            ' If no row matches the id, or the file is missing from disk, nothing is written.
            If objDR.Read Then
                Dim filepath As String = Server.MapPath("..") & "\contents\teachers\" & objDR("classid") & "\" & objDR("dirid") & "\" & objDR("actualname")
                If File.Exists(filepath) Then
                    Dim Filename As String
                    ' The download name comes from the disk path, so the user receives the actual
                    ' stored name rather than the display name kept in the database.
                    Filename = Path.GetFileName(filepath)
                    Response.Clear()
                    Response.ContentType = "application/octet-stream"
                    Response.AddHeader("Content-Disposition", "attachment; filename=""" + Filename + """")
                    ' Flush sends the cleared headers first, then WriteFile streams the file body
                    ' after them.
                    Response.Flush()
                    Response.WriteFile(filepath)
                End If

            End If
            objDR.Close()

        Catch ex As Exception

            Response.Write(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Leaves an open reader in resultDirs instead of returning it. With CloseConnection, the
    ''' connection stays open until that reader is closed, either in Page_Load or Page_Unload.
    ''' </summary>
    Private Sub getAllDirs()
        Try
            Dim objConn As SqlConnection
            objConn = New SqlConnection
            objConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As SqlCommand
            objCmd = New SqlCommand("as_GetAllDirs", objConn)
            objCmd.CommandType = CommandType.StoredProcedure

            Dim param As SqlParameter
            param = New SqlParameter("@DirType", SqlDbType.NVarChar, 255)
            ' The fixed DirType value "teachers" limits the list to this section's directories.
            param.Value = "teachers"
            objCmd.Parameters.Add(param)

            objConn.Open()
            resultDirs = objCmd.ExecuteReader(CommandBehavior.CloseConnection)

        Catch ex As Exception

            Response.Write(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an open reader of per-directory totals for the class in Session("ClassPageID"). If
    ''' parsing that value or running the query throws, the error is written and the function falls
    ''' through, returning Nothing.
    ''' </summary>
    Private Function getFilesCount() As SqlDataReader
        Try
            Dim objConn As SqlConnection
            objConn = New SqlConnection
            objConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As SqlCommand
            objCmd = New SqlCommand("as_GetFilesCount", objConn)
            objCmd.CommandType = CommandType.StoredProcedure

            Dim param As SqlParameter
            param = New SqlParameter("@ClassId", SqlDbType.Int)
            param.Value = Integer.Parse(Session("ClassPageID").ToString)
            objCmd.Parameters.Add(param)

            objConn.Open()
            Dim res As SqlDataReader
            res = objCmd.ExecuteReader(CommandBehavior.CloseConnection)

            Return res
        Catch ex As Exception
            Response.Write(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Scans the count rows for a matching dirid and returns its total, or 0 when the reader is
    ''' Nothing or no row matches. For example, rows (3, 12) and (5, 4) with dirid 5 give 4.
    ''' </summary>
    Function getFileCount(ByVal dirid As Integer) As Integer
        Dim res As SqlDataReader
        res = getFilesCount()
        If res Is Nothing Then Return 0
        While res.Read
            If res("dirid") = dirid Then
                getFileCount = res("total")
                Exit While
            End If
        End While
        ' Reached both after Exit While and after a full scan, so the reader and its connection
        ' are released either way.
        res.Close()

    End Function

    ''' <summary>
    ''' Like getAllDirs, stores an open reader in resultFiles rather than returning it. This one
    ''' lists the files of the session's class in the given directory.
    ''' </summary>
    Sub getFiles(ByVal dirid As Integer)
        Try
            Dim objConn As SqlConnection
            objConn = New SqlConnection
            objConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As SqlCommand
            objCmd = New SqlCommand("as_GetFiles", objConn)
            objCmd.CommandType = CommandType.StoredProcedure

            Dim param As SqlParameter
            param = New SqlParameter("@ClassId", SqlDbType.Int)
            param.Value = Integer.Parse(Session("ClassPageID").ToString)
            objCmd.Parameters.Add(param)
            param = New SqlParameter("@DirId", SqlDbType.Int)
            param.Value = dirid
            objCmd.Parameters.Add(param)

            objConn.Open()
            resultFiles = objCmd.ExecuteReader(CommandBehavior.CloseConnection)

        Catch ex As Exception

            Response.Write(ex.ToString)
        End Try
    End Sub

    ' Set when an upload is refused or fails, so the page stays to show why.
    Private uploadFailed As Boolean

    ''' <summary>
    ''' Each of the five upload slots is handled on its own with the same selected directory and
    ''' class. An empty slot is skipped, and one slot failing does not stop the others.
    ''' </summary>
    Private Sub upload_files_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upload_files.Click
        If uploadedFile1.PostedFile.FileName.ToString <> "" Then
            ' The part after the last backslash becomes actualname. For example,
            ' "C:\docs\notes.pdf" yields "notes.pdf", and a bare "notes.pdf" splits into one
            ' element, giving the same name.
            Dim namearr As Array = uploadedFile1.PostedFile.FileName.Split("\")

            upload_file(display_name1.Text, uploadedFile1.PostedFile, Integer.Parse(dirid.SelectedItem.Value), Integer.Parse(Session("ClassPageID").ToString), namearr(namearr.Length - 1))

        End If
        If uploadedFile2.PostedFile.FileName.ToString <> "" Then
            Dim namearr As Array = uploadedFile2.PostedFile.FileName.Split("\")

            upload_file(display_name2.Text, uploadedFile2.PostedFile, Integer.Parse(dirid.SelectedItem.Value), Integer.Parse(Session("ClassPageID").ToString), namearr(namearr.Length - 1))

        End If
        If uploadedFile3.PostedFile.FileName.ToString <> "" Then
            Dim namearr As Array = uploadedFile3.PostedFile.FileName.Split("\")

            upload_file(display_name3.Text, uploadedFile3.PostedFile, Integer.Parse(dirid.SelectedItem.Value), Integer.Parse(Session("ClassPageID").ToString), namearr(namearr.Length - 1))

        End If
        If uploadedFile4.PostedFile.FileName.ToString <> "" Then
            Dim namearr As Array = uploadedFile4.PostedFile.FileName.Split("\")

            upload_file(display_name4.Text, uploadedFile4.PostedFile, Integer.Parse(dirid.SelectedItem.Value), Integer.Parse(Session("ClassPageID").ToString), namearr(namearr.Length - 1))

        End If
        If uploadedFile5.PostedFile.FileName.ToString <> "" Then
            Dim namearr As Array = uploadedFile5.PostedFile.FileName.Split("\")

            upload_file(display_name5.Text, uploadedFile5.PostedFile, Integer.Parse(dirid.SelectedItem.Value), Integer.Parse(Session("ClassPageID").ToString), namearr(namearr.Length - 1))

        End If
        ' Redirecting reloads the page with a fresh list. It is skipped when any slot set
        ' uploadFailed, so the error text written during this request stays visible.
        If Not uploadFailed Then Response.Redirect("TeachersFileManager.aspx")
    End Sub


    ''' <summary>
    ''' Builds the class and directory folders if they are absent, then saves the file and records
    ''' it in the database. For example, classid 7 and dirid 3 give saveDir
    ''' ..\contents\teachers\7\3\.
    ''' </summary>
    Private Sub upload_file(ByRef name As String, ByRef postedFile As HttpPostedFile, ByRef dirid As Integer, ByRef classid As Integer, ByVal actualname As String)

        Dim saveDir As String
        saveDir = Server.MapPath("..") & "\contents\teachers\"
        Dim fileName As String
        If Not System.IO.Directory.Exists(saveDir & classid.ToString) Then
            System.IO.Directory.CreateDirectory(saveDir & classid.ToString)
        End If
        If Not System.IO.Directory.Exists(saveDir & classid.ToString & "\" & dirid.ToString) Then
            System.IO.Directory.CreateDirectory(saveDir & classid.ToString & "\" & dirid.ToString)
        End If
        saveDir = saveDir & classid.ToString & "\" & dirid.ToString & "\"
        If Not (postedFile Is Nothing) Then
            Try
                ' Retrieve the name of the file that is posted.
                fileName = System.IO.Path.GetFileName(postedFile.FileName)
                ' The type check happens before SaveAs, so a refused file is never written to disk
                ' and no database row is added for it.
                If add_files.IsServerExecutable(fileName) Then
                    Response.Write("File type not allowed: " & HttpUtility.HtmlEncode(fileName))
                    uploadFailed = True
                    Exit Sub
                End If

                postedFile.SaveAs(saveDir & fileName)

                ' The database row is written only after SaveAs returns. If saving throws, the
                ' catch runs instead and no record is created.
                save_file(name, dirid, classid, actualname)
            Catch Ex As Exception
                Response.Write(Ex.ToString)
                uploadFailed = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Inserts the file record through as_InsertDocumentFile. An empty display name falls back to
    ''' actualname. Because filename is ByRef through upload_file, that fallback also flows back
    ''' into the caller's name argument.
    ''' </summary>
    Private Sub save_file(ByRef filename As String, ByRef dirid As Integer, ByRef classid As Integer, ByVal actualname As String)

        Try
            Dim objConn As SqlConnection
            objConn = New SqlConnection
            objConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As SqlCommand
            objCmd = New SqlCommand("as_InsertDocumentFile", objConn)
            objCmd.CommandType = CommandType.StoredProcedure
            Dim param As SqlParameter
            param = New SqlParameter("@FileName", SqlDbType.NVarChar, 255)
            If filename = "" Then
                filename = actualname
            End If
            param.Value = filename
            objCmd.Parameters.Add(param)

            param = New SqlParameter("@ClassId", SqlDbType.Int)
            param.Value = classid
            objCmd.Parameters.Add(param)

            param = New SqlParameter("@DirId", SqlDbType.Int)
            param.Value = dirid
            objCmd.Parameters.Add(param)

            param = New SqlParameter("@ActualName", SqlDbType.NVarChar, 255)
            param.Value = actualname
            objCmd.Parameters.Add(param)

            objConn.Open()
            objCmd.ExecuteNonQuery()
            objConn.Close()
        Catch ex As Exception
            Response.Write(ex.ToString)
            ' A database failure also sets uploadFailed, so upload_files_Click will not redirect
            ' away from the error text.
            uploadFailed = True
        End Try
    End Sub


    ''' <summary>
    ''' Closes the reader left by the second getAllDirs call, which also closes its connection
    ''' because it was opened with CloseConnection.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If Not resultDirs Is Nothing Then
            resultDirs.Close()
        End If
    End Sub
End Class
