' Lists the twenty newest rows of as_Errors, ordered by DateTime descending, in a grid on first
' load. A button deletes every row from that table. Each handler opens and closes its own
' connection.
Imports System
Imports System.Data.SqlClient

Public Class show_errors
	Inherits System.Web.UI.Page
	Protected WithEvents btnClearErrors As System.Web.UI.WebControls.Button
	Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid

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

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
		If Not Page.IsPostBack Then
			Dim conn As New SqlConnection(Configuration.ConfigurationSettings.AppSettings("sConnection"))
			If conn.State = ConnectionState.Closed Then conn.Open()
			Dim da As New SqlDataAdapter
			With da
				.SelectCommand = New SqlClient.SqlCommand
				With .SelectCommand
					.CommandText = "Select Top 20 * from as_Errors order by DateTime Desc"
					.CommandType = CommandType.Text
					.Connection = conn
				End With
				Dim ds As New DataSet
				' Fill loads the rows into a new table in the DataSet, and the grid binds to that
				' first table.
				.Fill(ds)
				DataGrid1.DataSource = ds
				DataGrid1.DataBind()
			End With
			If conn.State = ConnectionState.Open Then conn.Close()
		End If
	End Sub

	''' <summary>
	''' Deletes all rows without a filter. Any exception is swallowed, so a failed delete leaves the
	''' grid as it was.
	''' </summary>
	Private Sub btnClearErrors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearErrors.Click
		Dim conn As New SqlConnection(Configuration.ConfigurationSettings.AppSettings("sConnection"))
		If conn.State = ConnectionState.Closed Then conn.Open()
		Dim cmd As New SqlClient.SqlCommand
		With cmd
			.CommandType = CommandType.Text
			.CommandText = "Delete from as_Errors"
			Try
				.Connection = conn
				.ExecuteNonQuery()
				' Binding Nothing empties the grid without querying the table again.
				DataGrid1.DataSource = Nothing
				DataGrid1.DataBind()
			Catch ex As Exception
				'ignore 
            End Try
		End With
		If conn.State = ConnectionState.Open Then conn.Close()
	End Sub
End Class
