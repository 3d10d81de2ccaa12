Imports System.Configuration

Public Class ViewFiles
    Inherits System.Web.UI.UserControl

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


#Region "Declaration"
    Dim _ClassID As Integer = 0

    Property ClassID() As Integer
        Get
            Return _ClassID
        End Get
        Set(ByVal Value As Integer)
            _ClassID = Value

        End Set
    End Property

#End Region

    ''' <summary>
    ''' Download User Selected File
    ''' </summary>
    ''' <param name="id">File Unique Identity</param>
    Private Sub DownloadFile(ByVal id As Integer)
        Dim com As SqlClient.SqlCommand
        Dim conn As New SqlClient.SqlConnection
        Try
            '  database connection and property configuration

            conn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            com = New SqlClient.SqlCommand("as_GetFile", conn)
            com.CommandType = CommandType.StoredProcedure

            Dim id_param As New SqlClient.SqlParameter("@id", SqlDbType.Int)
            id_param.Value = id
            com.Parameters.Add(id_param)

            conn.Open()

            Dim retDir As String

            '  retrieving query resultset to dtr object

            Dim dtr As SqlClient.SqlDataReader = com.ExecuteReader(CommandBehavior.CloseConnection)

            If (dtr.Read()) Then
                retDir = CStr(Server.MapPath(".") & "\contents\teachers\" & dtr("classid") & "\" & dtr("dirid") & "\" & dtr("actualname"))

                If (System.IO.File.Exists(retDir)) Then
                    Dim name As String = System.IO.Path.GetFileName(retDir)
                    Response.Clear()
                    Response.ContentType = "application/octet-stream"
                    Response.AddHeader("Content-Disposition", _
                    "attachment; filename=""" & name & """")
                    Response.Flush()
                    Response.WriteFile(retDir)
                End If

            End If
            dtr.Close()

        Catch e As Exception
            Response.Write(e.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Retrieve All directories to Data Reader objects
    ''' </summary>
    Private Sub getAllDirs()
        Dim com As SqlClient.SqlCommand
        Dim conn As New SqlClient.SqlConnection
        Try
            '  database connection and property configuration
            conn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            com = New SqlClient.SqlCommand("as_GetAllDirs", conn)
            com.CommandType = CommandType.StoredProcedure
            Dim DirType_param As New SqlClient.SqlParameter("@DirType", SqlDbType.VarChar, 255)
            DirType_param.Value = "teachers"
            com.Parameters.Add(DirType_param)
            conn.Open()

            resultDirs = com.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            Response.Write(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Get Total Files Count
    ''' </summary>
    Private Function getFilesCount() As SqlClient.SqlDataReader
        Dim com As SqlClient.SqlCommand
        Dim conn As New SqlClient.SqlConnection
        Try
            '  database connection and property configuration
            conn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            com = New SqlClient.SqlCommand("as_GetFilesCount", conn)
            com.CommandType = CommandType.StoredProcedure
            Dim ClassId_param As New SqlClient.SqlParameter("@ClassId", SqlDbType.Int)
            ClassId_param.Value = ClassID
            com.Parameters.Add(ClassId_param)
            conn.Open()
            Dim dtr As SqlClient.SqlDataReader = com.ExecuteReader(CommandBehavior.CloseConnection)
            Return dtr
        Catch ex As Exception
            Response.Write(ex.ToString())
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get Files Count Based on Unique Directory
    ''' </summary>
    ''' <param name="dirid">Unique Directory Number</param>
    Function getFileCount(ByVal dirid As Integer) As Integer
        Dim iCount As Integer
        Dim dtr As SqlClient.SqlDataReader
        dtr = Me.getFilesCount()
        If dtr Is Nothing Then Return iCount
        Do While dtr.Read
            If dtr("dirid") = dirid Then
                iCount = CInt(dtr("total"))
                Exit Do
            End If
        Loop
        dtr.Close()
        Return iCount
    End Function

    ''' <summary>
    ''' Retrieve All files under selected  directory
    ''' </summary>
    ''' <param name="dirid">Get files based on Unique Directory number.</param>
    Sub getFiles(ByVal dirid As Integer)
        Dim com As SqlClient.SqlCommand
        Dim conn As New SqlClient.SqlConnection
        Try
            '  database connection and property configuration
            conn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            com = New SqlClient.SqlCommand("as_GetFiles", conn)
            com.CommandType = CommandType.StoredProcedure
            Dim ClassId_param As New SqlClient.SqlParameter("@ClassId", SqlDbType.Int)
            ClassId_param.Value = ClassID
            com.Parameters.Add(ClassId_param)

            Dim DirId_param As New SqlClient.SqlParameter("@DirId", SqlDbType.Int)
            DirId_param.Value = dirid
            com.Parameters.Add(DirId_param)

            conn.Open()
            resultFiles = com.ExecuteReader(CommandBehavior.CloseConnection)

        Catch ex As Exception
            Response.Write(ex.ToString())
        End Try
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            Call getAllDirs()
            Dim dtrCount As SqlClient.SqlDataReader = getFilesCount()
            If Not dtrCount Is Nothing Then dtrCount.Close()
            If Request.QueryString("down_file") <> "" Then
                DownloadFile(CInt(Request.QueryString("down_file")))
                Response.End()
            End If
        End If
    End Sub

    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If Not resultDirs Is Nothing Then
            resultDirs.Close()
        End If
    End Sub
End Class
