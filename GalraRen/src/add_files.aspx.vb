Imports System.Data.SqlClient
Imports System.Configuration
Imports System.IO
Imports System
Imports System.Web
''' <summary>
''' Accepts up to five uploaded files, each with an optional display name, stores them under
''' contents\teachers\&lt;classid&gt;\&lt;dirid&gt; one folder above the page, and records each one
''' in the database through the as_InsertDocumentFile stored procedure. The click handler visits the
''' five slots in order and passes each non-empty one to upload_file, along with the query-string id
''' and the session ClassPageID. upload_file refuses server-executable names, writes the file to
''' disk and then calls save_file for the database row. Any refusal or exception in either routine
''' sets the shared uploadFailed flag, which stops the final redirect so the messages written to the
''' response stay on screen.
''' </summary>
Public Class add_files
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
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

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ' Set when an upload is refused or fails, so the page stays to show why.
    Private uploadFailed As Boolean

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Private Sub upload_files_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upload_files.Click
        ' S holds the client path split on backslashes, and its last element is the bare name:
        ' "C:\docs\notes.pdf" gives S(2) = "notes.pdf", and a name with no backslash gives itself.
        Dim S As Array
        ' An empty slot posts an empty FileName and is skipped. Each slot runs on its own, so a
        ' refused or failed slot does not stop the later ones.
        If uploadedFile1.PostedFile.FileName.ToString <> "" Then
            S = uploadedFile1.PostedFile.FileName.Split("\")
            ' The id and ClassPageID values are parsed here, outside any Try, so a missing or
            ' non-numeric value throws out of the handler before this slot is saved.
            upload_file(display_name1.Text, uploadedFile1.PostedFile, Integer.Parse(Request.QueryString("id")), Integer.Parse(Session("ClassPageID").ToString), S(S.Length - 1))
        End If
        If uploadedFile2.PostedFile.FileName.ToString <> "" Then
            S = uploadedFile2.PostedFile.FileName.Split("\")
            upload_file(display_name2.Text, uploadedFile2.PostedFile, Integer.Parse(Request.QueryString("id")), Integer.Parse(Session("ClassPageID").ToString), S(S.Length - 1))
        End If
        If uploadedFile3.PostedFile.FileName.ToString <> "" Then
            S = uploadedFile3.PostedFile.FileName.Split("\")
            upload_file(display_name3.Text, uploadedFile3.PostedFile, Integer.Parse(Request.QueryString("id")), Integer.Parse(Session("ClassPageID").ToString), S(S.Length - 1))
        End If
        If uploadedFile4.PostedFile.FileName.ToString <> "" Then
            S = uploadedFile4.PostedFile.FileName.Split("\")
            upload_file(display_name4.Text, uploadedFile4.PostedFile, Integer.Parse(Request.QueryString("id")), Integer.Parse(Session("ClassPageID").ToString), S(S.Length - 1))
        End If
        If uploadedFile5.PostedFile.FileName.ToString <> "" Then
            S = uploadedFile5.PostedFile.FileName.Split("\")
            upload_file(display_name5.Text, uploadedFile5.PostedFile, Integer.Parse(Request.QueryString("id")), Integer.Parse(Session("ClassPageID").ToString), S(S.Length - 1))
        End If
        ' The redirect happens only when no slot set uploadFailed.
        If Not uploadFailed Then Response.Redirect("TeachersFileManager.aspx")
    End Sub

#Region "Upload Functions"
    ''' <summary>
    ''' The folders are created before the file name is checked, so a refused file still leaves its
    ''' class and directory folders in place.
    ''' </summary>
    Private Sub upload_file(ByRef name As String, ByRef postedFile As HttpPostedFile, ByRef dirid As Integer, ByRef classid As Integer, ByVal actualname As String)
        Dim filename As String
        ' MapPath("..") is the parent of the requested page's folder, so contents sits beside that
        ' folder.
        Dim savefile As String = Server.MapPath("..") & "\contents\teachers\"
        If Not (Directory.Exists(savefile & classid.ToString)) Then
            Directory.CreateDirectory(savefile & classid.ToString)
        End If
        If Not (Directory.Exists(savefile & classid.ToString & "\" & dirid.ToString)) Then
            Directory.CreateDirectory(savefile & classid.ToString & "\" & dirid.ToString)
        End If

        ' For example, classid 12 and dirid 3 give ...\contents\teachers\12\3\.
        savefile = savefile & classid.ToString & "\" & dirid.ToString & "\"

        If Not postedFile Is Nothing Then
            Try
                filename = Path.GetFileName(postedFile.FileName)
                ' A refused name is reported HTML-encoded, and the routine returns before anything
                ' is written to disk or the database.
                If IsServerExecutable(filename) Then
                    Response.Write("File type not allowed: " & HttpUtility.HtmlEncode(filename))
                    uploadFailed = True
                    Exit Sub
                End If
                ' The file is saved before the database row, so if save_file fails the file stays
                ' on disk with uploadFailed set.
                postedFile.SaveAs(savefile & filename)
                save_file(name, dirid, classid, actualname)
            Catch ex As Exception
                Response.Write(ex.ToString)
                uploadFailed = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' A file of a type that the web server runs as code, which no upload may store.
    ''' </summary>
    Friend Shared Function IsServerExecutable(ByVal filename As String) As Boolean
        Dim blocked As String() = {".aspx", ".asp", ".asa", ".ashx", ".asmx", ".axd", ".cer", ".cdx", ".idc", ".htr", ".shtml", ".shtm", ".stm", ".svc", ".soap", ".rem", ".xamlx", ".xoml", ".rules", ".cshtml", ".vbhtml", ".php"}
        ' Any name containing a colon is refused, whatever its extension.
        If filename.IndexOf(":"c) >= 0 Then Return True
        ' Trailing dots and spaces are trimmed and the result is lowercased, so "Page.ASPX. "
        ' yields ".aspx" and matches. A name with no extension yields "", which is not blocked.
        Dim ext As String = Path.GetExtension(filename.TrimEnd("."c, " "c)).ToLower()
        Return Array.IndexOf(blocked, ext) >= 0
    End Function
    ''' <summary>
    ''' Writes one row naming the stored file. The display name and actualname are sent as
    ''' VarChar(50), while classid and dirid are sent as ints.
    ''' </summary>
    Private Sub save_file(ByRef filename As String, ByRef dirid As Integer, ByRef classid As Integer, ByVal actualname As String)

        Dim Myconn As New SqlConnection
        Try
            Dim MyCommand As SqlCommand
            Myconn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            MyCommand = New SqlCommand("as_InsertDocumentFile", Myconn)
            MyCommand.CommandType = CommandType.StoredProcedure

            Dim prmFileName As New SqlParameter("@FileName", SqlDbType.VarChar, 50)
            ' A blank display name falls back to the stored file name. Because filename is ByRef
            ' all the way up from the text box, this value is copied back into that box's Text.
            If filename = "" Then filename = actualname
            prmFileName.Value = filename
            MyCommand.Parameters.Add(prmFileName)

            Dim prmClassId As New SqlParameter("@ClassId", SqlDbType.Int)
            prmClassId.Value = classid
            MyCommand.Parameters.Add(prmClassId)

            Dim prmDirId As New SqlParameter("@DirId", SqlDbType.Int)
            prmDirId.Value = dirid
            MyCommand.Parameters.Add(prmDirId)

            Dim prmActualName As New SqlParameter("@ActualName", SqlDbType.VarChar, 50)
            prmActualName.Value = actualname
            MyCommand.Parameters.Add(prmActualName)

            Myconn.Open()
            MyCommand.ExecuteNonQuery()
        Catch ex As Exception
            Response.Write(ex.ToString)
            uploadFailed = True
        Finally
            ' Close in Finally runs after success or failure, and closing a connection that was
            ' never opened does nothing.
            Myconn.Close()
        End Try

    End Sub
#End Region
End Class
