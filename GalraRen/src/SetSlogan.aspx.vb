' Lets an editor change the site title and slogan and five intro lines. The title and slogan live
' in the as_Pages row whose ParentID is -1, and the intro lines are kept in separate text files.
' On first load, the five files are parsed into the intro boxes and the title and slogan are read
' from the database. On Update, the row is updated first and then all five files are rewritten.
' Each file holds one key=value line, and both the key and the file name come from the file1 to
' file5 app settings.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO


Public Class SetSlogan
	Inherits System.Web.UI.Page
	Protected WithEvents txtIntroLine5 As System.Web.UI.WebControls.TextBox
	Protected WithEvents txtIntroLine4 As System.Web.UI.WebControls.TextBox
	Protected WithEvents txtTitle As System.Web.UI.WebControls.TextBox
	Protected WithEvents txtIntroLine3 As System.Web.UI.WebControls.TextBox
	Protected WithEvents txtIntroLine2 As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button

	Protected WithEvents txtSlogan As System.Web.UI.WebControls.TextBox
	Protected WithEvents txtIntroLine1 As System.Web.UI.WebControls.TextBox

	''' <summary>
	''' Shared by Page_Load and btnUpdate_Click, and closed in Page_Unload.
	''' </summary>
	Private conn As New SqlConnection(Configuration.ConfigurationSettings.AppSettings("sConnection"))
	Private cmd As New SqlCommand

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' Each file is deleted and recreated with a single key=value line. If the file1 setting is
	''' Line1 and the box holds " Welcome ", Line1.txt receives "Line1=Welcome". sPath is joined to
	''' the name without adding a separator, so the mapped IntroPath must already end in one.
	''' </summary>
	Private Sub WriteIntroTextFiles()
		Dim sPath As String = Server.MapPath(Configuration.ConfigurationSettings.AppSettings("IntroPath"))
		Dim sFilePath1 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file1") & ".txt"
		Dim sFilePath2 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file2") & ".txt"
		Dim sFilePath3 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file3") & ".txt"
		Dim sFilePath4 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file4") & ".txt"
		Dim sFilePath5 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file5") & ".txt"

		If File.Exists(sFilePath1) Then File.Delete(sFilePath1)
		Dim sw As StreamWriter = File.CreateText(sFilePath1)
		sw.NewLine = vbCrLf
		sw.WriteLine(Configuration.ConfigurationSettings.AppSettings("file1") & "=" & Me.txtIntroLine1.Text.Trim)
		sw.Close()

		If File.Exists(sFilePath2) Then File.Delete(sFilePath2)
		sw = File.CreateText(sFilePath2)
		sw.NewLine = vbCrLf
		sw.WriteLine(Configuration.ConfigurationSettings.AppSettings("file2") & "=" & Me.txtIntroLine2.Text.Trim)
		sw.Close()

		If File.Exists(sFilePath3) Then File.Delete(sFilePath3)
		sw = File.CreateText(sFilePath3)
		sw.NewLine = vbCrLf
		sw.WriteLine(Configuration.ConfigurationSettings.AppSettings("file3") & "=" & Me.txtIntroLine3.Text.Trim)
		sw.Close()

		If File.Exists(sFilePath4) Then File.Delete(sFilePath4)
		sw = File.CreateText(sFilePath4)
		sw.NewLine = vbCrLf
		sw.WriteLine(Configuration.ConfigurationSettings.AppSettings("file4") & "=" & Me.txtIntroLine4.Text.Trim)
		sw.Close()

		If File.Exists(sFilePath5) Then File.Delete(sFilePath5)
		sw = File.CreateText(sFilePath5)
		sw.NewLine = vbCrLf
		' Write rather than WriteLine leaves this file without a trailing line break, and
		' ReadIntroTextFiles trims, so both forms read back the same.
		sw.Write(Configuration.ConfigurationSettings.AppSettings("file5") & "=" & Me.txtIntroLine5.Text.Trim)
		sw.Close()

	End Sub

	''' <summary>
	''' Each file is split on '=' and element 1 is taken. "Line1=a=b" yields "a", and a file without
	''' '=' has no element 1 and throws. A missing file makes the StreamReader constructor throw.
	''' </summary>
	Private Sub ReadIntroTextFiles()
		Dim sPath As String = Server.MapPath(Configuration.ConfigurationSettings.AppSettings("IntroPath"))
		Dim sFilePath1 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file1") & ".txt"
		Dim sFilePath2 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file2") & ".txt"
		Dim sFilePath3 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file3") & ".txt"
		Dim sFilePath4 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file4") & ".txt"
		Dim sFilePath5 As String = sPath & Configuration.ConfigurationSettings.AppSettings("file5") & ".txt"
		Dim sr As New StreamReader(sFilePath1)
		Dim sContents As String = sr.ReadToEnd
		Dim sLineCaptions() As String = sContents.Split("="c)
		Me.txtIntroLine1.Text = sLineCaptions(1).Trim
		sr.Close()
		sr = New StreamReader(sFilePath2)
		sContents = sr.ReadToEnd
		sLineCaptions = sContents.Split("="c)
		Me.txtIntroLine2.Text = sLineCaptions(1).Trim
		sr.Close()
		sr = New StreamReader(sFilePath3)
		sContents = sr.ReadToEnd
		sLineCaptions = sContents.Split("="c)
		Me.txtIntroLine3.Text = sLineCaptions(1).Trim
		sr.Close()
		sr = New StreamReader(sFilePath4)
		sContents = sr.ReadToEnd
		sLineCaptions = sContents.Split("="c)
		Me.txtIntroLine4.Text = sLineCaptions(1).Trim
		sr.Close()
		sr = New StreamReader(sFilePath5)
		sContents = sr.ReadToEnd
		sLineCaptions = sContents.Split("="c)
		Me.txtIntroLine5.Text = sLineCaptions(1).Trim
		sr.Close()
	End Sub
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
		If Not Page.IsPostBack Then
			' Runs before the database read, so a missing or malformed intro file stops the load
			' before the title and slogan are filled.
			ReadIntroTextFiles()
			conn.Open()

			With cmd
				' The home row is the one with ParentID -1, and only the first such row is shown.
				.CommandText = " Select * from as_Pages where ParentID=-1"
				.CommandType = CommandType.Text
				.Connection = conn
				Dim dr As SqlDataReader
				dr = .ExecuteReader
				' If there is no such row, both boxes stay empty.
				If dr.Read Then
                    txtSlogan.Text = dr("BodyHeading")
					txtTitle.Text = dr("PageName")
				End If
			End With
		End If
	End Sub

	''' <summary>
	''' Updates every ParentID -1 row with the box values passed as parameters. The files are
	''' rewritten only after ExecuteNonQuery returns, so if the update throws, the files keep their
	''' old text.
	''' </summary>
	Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
		With cmd
			.CommandText = "Update as_Pages set PageName=@PageName,BodyHeading=@Heading where ParentID=-1"
			.CommandType = CommandType.Text
			.Connection = conn
			' On a postback Page_Load does not open the connection, so it is opened here.
			If conn.State = ConnectionState.Closed Then conn.Open()
			.Parameters.Add(New SqlParameter("@PageName", txtTitle.Text))
			.Parameters.Add(New SqlParameter("@Heading", txtSlogan.Text))
            .ExecuteNonQuery()

		End With
		WriteIntroTextFiles()
	End Sub

	''' <summary>
	''' Closes the connection opened by whichever handler ran in this request.
	''' </summary>
	Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
		If conn.State = ConnectionState.Open Then conn.Close()
	End Sub

End Class
