Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

''' <summary>
''' Lists the teacher-calendar directories and the files in them for one class, and streams a chosen
''' file back as a download. getTeacherCalenderDir returns a reader over directories of type
''' "teacherCalender". getFiles fills the shared resultFiles field for the ClassID set by the host
''' and a given directory id. On first load, a down_file query value triggers DownloadFile, and the
''' response is then ended. Each query opens its own connection, which closes with its reader, and
''' errors are written into the response instead of being thrown.
''' </summary>
Public Class CalenderFiles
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

    Protected dirDataReader As System.Data.SqlClient.SqlDataReader
    Protected resultFiles As System.Data.SqlClient.SqlDataReader

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If (Not Page.IsPostBack) Then
            ' In VB a missing key gives Nothing, which compares equal to "", so ordinary page
            ' loads skip the download path.
            If (Request.QueryString("down_file") <> "") Then
                DownloadFile(CInt(Request.QueryString("down_file")))
                ' Ending here keeps the control's markup from being appended after the file bytes.
                Response.End()
            End If
        End If

    End Sub

    Private _ClassID As Int32 = 0
    Public Property ClassID() As Int32
        Get
            Return _ClassID
        End Get
        Set(ByVal Value As Int32)
            _ClassID = Value
        End Set
    End Property

    Public Function getTeacherCalenderDir() As SqlDataReader
        Try
            Dim ds As New SqlConnection
            ds.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As New SqlCommand("as_GetAllDirs", ds)
            objCmd.CommandType = CommandType.StoredProcedure
            Dim paramDirType As New SqlParameter("@DirType", SqlDbType.NVarChar, 255)
            paramDirType.Value = "teacherCalender"
            objCmd.Parameters.Add(paramDirType)
            ds.Open()
            ' Because of CloseConnection, the caller must close this reader to release the
            ' connection. On an exception, the function returns Nothing after writing the error.
            Return objCmd.ExecuteReader(CommandBehavior.CloseConnection)

        Catch ex As Exception
            Response.Write(ex.ToString())
        End Try
    End Function

    Public Sub getFiles(ByVal dirid As Integer)
        Try
            Dim ds As New SqlConnection
            ds.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As New SqlCommand("as_GetFiles", ds)
            objCmd.CommandType = CommandType.StoredProcedure

            Dim paramClassid As New SqlParameter("@ClassId", SqlDbType.Int)
            paramClassid.Value = Me.ClassID
            objCmd.Parameters.Add(paramClassid)

            Dim paramDirid As New SqlParameter("@DirId", SqlDbType.Int)
            paramDirid.Value = dirid
            objCmd.Parameters.Add(paramDirid)

            ds.Open()
            ' The reader is kept in a field for later binding. If the query fails, it keeps its
            ' earlier value.
            resultFiles = objCmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            Response.Write(ex.ToString())
        End Try
    End Sub

    Private Sub DownloadFile(ByVal id As Int32)
        Try
            Dim ds As New SqlConnection
            ds.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Dim objCmd As New SqlCommand("as_GetFile", ds)
            objCmd.CommandType = CommandType.StoredProcedure

            Dim paramid As New SqlParameter("@id", SqlDbType.Int)
            paramid.Value = id
            objCmd.Parameters.Add(paramid)
            ds.Open()

            Dim dtr As SqlDataReader = objCmd.ExecuteReader(CommandBehavior.CloseConnection)
            If (dtr.Read()) Then

                ' With classid 3, dirid 7 and actualname "a.pdf", this gives <current
                ' folder>\contents\teachers\3\7\a.pdf.
                Dim f As String = Server.MapPath(".") + "\contents\teachers\" & dtr.Item("classid") & "\" & dtr.Item("dirid") & "\" & dtr.Item("actualname")

                ' If no row or file is found, nothing is sent, and Page_Load then ends an empty
                ' response.
                If (System.IO.File.Exists(f)) Then
                    Dim filename As String = System.IO.Path.GetFileName(f)

                    Response.Clear()
                    Response.ContentType = "application/octet-stream"
                    Response.AddHeader("Content-Disposition", "attachment; filename=""" + filename + """")
                    ' The headers are sent before the file body is written.
                    Response.Flush()
                    Response.WriteFile(f)

                End If
            End If
            ' Closing the reader also closes its connection.
            dtr.Close()
        Catch ex As Exception
            Response.Write(ex.ToString())
        End Try
    End Sub

End Class
