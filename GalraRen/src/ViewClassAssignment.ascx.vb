Imports System
Imports System.Drawing.Image
Imports System.Data
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

''' <summary>
'''		Summary description for ViewClassAssignment.
''' </summary>
Public MustInherit Class ViewClassAssignment
	Inherits System.Web.UI.UserControl
	Protected WithEvents txtTitle As System.Web.UI.WebControls.Label
	Protected WithEvents txtSubject As System.Web.UI.WebControls.Label
	Protected WithEvents txtStartDate As System.Web.UI.WebControls.Label
	Protected WithEvents txtEndDate As System.Web.UI.WebControls.Label
	Protected WithEvents txtSubmitDate As System.Web.UI.WebControls.Label
	''' <summary>
	''' The image button and the link hold the same CommandArgument, the stored attachment name, and
	''' share one Click handler, so either one leads to the same file.
	''' </summary>
	Protected WithEvents imgbtnAttachement As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lnkAttachment As System.Web.UI.WebControls.LinkButton
	Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
       Protected WithEvents daClassAssignment As System.Data.SqlClient.SqlDataAdapter
       Protected WithEvents SqlInsertCommand1 As System.Data.SqlClient.SqlCommand
       Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
	Protected WithEvents SqlUpdateCommand1 As System.Data.SqlClient.SqlCommand
       Protected WithEvents DsClassAssignments1 As GalraRen.dsClassAssignments
	Protected WithEvents lblDetails As System.Web.UI.WebControls.Label

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
           Me.SqlConn = New System.Data.SqlClient.SqlConnection
           Me.daClassAssignment = New System.Data.SqlClient.SqlDataAdapter
           Me.SqlInsertCommand1 = New System.Data.SqlClient.SqlCommand
           Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
           Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand
           Me.DsClassAssignments1 = New GalraRen.dsClassAssignments
           CType(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).BeginInit()
           '
           'SqlConn
           '
           Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Galraren;integrated security=SSPI;persis" & _
           "t security info=False;workstation id=GALAXY;packet size=4096"
           '
           'daClassAssignment
           '
           Me.daClassAssignment.InsertCommand = Me.SqlInsertCommand1
           Me.daClassAssignment.SelectCommand = Me.SqlSelectCommand1
           Me.daClassAssignment.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "as_ClassAssignments", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("AsignID", "AsignID"), New System.Data.Common.DataColumnMapping("ClassPageID", "ClassPageID"), New System.Data.Common.DataColumnMapping("AsignTitle", "AsignTitle"), New System.Data.Common.DataColumnMapping("Subject", "Subject"), New System.Data.Common.DataColumnMapping("StartDate", "StartDate"), New System.Data.Common.DataColumnMapping("EndDate", "EndDate"), New System.Data.Common.DataColumnMapping("SubmitDate", "SubmitDate"), New System.Data.Common.DataColumnMapping("Attachment", "Attachment"), New System.Data.Common.DataColumnMapping("AssignmentHTML", "AssignmentHTML")})})
           Me.daClassAssignment.UpdateCommand = Me.SqlUpdateCommand1
           '
           'SqlInsertCommand1
           '
           Me.SqlInsertCommand1.CommandText = "[InsClassAssignment]"
           Me.SqlInsertCommand1.CommandType = System.Data.CommandType.StoredProcedure
           Me.SqlInsertCommand1.Connection = Me.SqlConn
           Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
           Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ClassPageID", System.Data.SqlDbType.Int, 4, "ClassPageID"))
           Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@AsignTitle", System.Data.SqlDbType.VarChar, 255, "AsignTitle"))
           Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Subject", System.Data.SqlDbType.VarChar, 255, "Subject"))
           Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@StartDate", System.Data.SqlDbType.VarChar, 25, "StartDate"))
           Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@EndDate", System.Data.SqlDbType.VarChar, 25, "EndDate"))
           Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@SubmitDate", System.Data.SqlDbType.VarChar, 25, "SubmitDate"))
           Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Attachment", System.Data.SqlDbType.VarChar, 255, "Attachment"))
           Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@AssignmentHTML", System.Data.SqlDbType.Text, 0, "AssignmentHTML"))
           '
           'SqlSelectCommand1
           '
           Me.SqlSelectCommand1.CommandText = "[GetClassAssignment]"
           Me.SqlSelectCommand1.CommandType = System.Data.CommandType.StoredProcedure
           Me.SqlSelectCommand1.Connection = Me.SqlConn
           Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
           Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@AID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
           Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ClassID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
           '
           'SqlUpdateCommand1
           '
           Me.SqlUpdateCommand1.CommandText = "[SetClassAssignment]"
           Me.SqlUpdateCommand1.CommandType = System.Data.CommandType.StoredProcedure
           Me.SqlUpdateCommand1.Connection = Me.SqlConn
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ClassPageID", System.Data.SqlDbType.Int, 4, "ClassPageID"))
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@AsignTitle", System.Data.SqlDbType.VarChar, 255, "AsignTitle"))
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Subject", System.Data.SqlDbType.VarChar, 255, "Subject"))
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@StartDate", System.Data.SqlDbType.VarChar, 25, "StartDate"))
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@EndDate", System.Data.SqlDbType.VarChar, 25, "EndDate"))
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@SubmitDate", System.Data.SqlDbType.VarChar, 25, "SubmitDate"))
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Attachment", System.Data.SqlDbType.VarChar, 255, "Attachment"))
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@AssignmentHTML", System.Data.SqlDbType.Text, 0, "AssignmentHTML"))
           Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_AsignID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AsignID", System.Data.DataRowVersion.Original, Nothing))
           '
           'DsClassAssignments1
           '
           Me.DsClassAssignments1.DataSetName = "dsClassAssignments"
           Me.DsClassAssignments1.Locale = New System.Globalization.CultureInfo("en-US")
           Me.DsClassAssignments1.Namespace = "http://www.tempuri.org/dsClassAssignments.xsd"
           CType(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
           ' Replaces the connection string that InitializeComponent just set with the
           ' "sConnection" app setting, so it must come after that call, which creates SqlConn.
           SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")

	End Sub


	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' A connection's string can only be changed while it is closed.
		If SqlConn.State = ConnectionState.Closed Then SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
		If Not Page.IsPostBack Then
			If Visible Then
				Dim sAttachment As String
				' Both query values must be present; otherwise the attachment controls keep their
				' markup defaults.
				If Request("ID") Is Nothing OrElse Request("AsignID") Is Nothing Then Exit Sub

                   With daClassAssignment
                       ' The values go in as strings to Int parameters, so Fill needs them to be
                       ' numeric.
                       .SelectCommand.Parameters("@ClassID").Value = Request("ID").ToString
                       .SelectCommand.Parameters("@AID").Value = Request("AsignID").ToString
                       .Fill(DsClassAssignments1)
                   End With
				' With no matching row the control returns before binding.
				If DsClassAssignments1.Tables(0).Rows.Count = 0 Then Exit Sub
				sAttachment = DsClassAssignments1.Tables(0).Rows(0)("Attachment").ToString
				If sAttachment.Trim.Length > 0 Then
					lnkAttachment.CommandArgument = sAttachment
					imgbtnAttachement.CommandArgument = sAttachment
					' Every "_" plus AsignID is removed from the shown name only, so
					' "notes_42.doc" with AsignID 42 shows as "notes.doc" while the redirect still
					' uses "notes_42.doc".
					sAttachment = sAttachment.Replace("_" & DsClassAssignments1.Tables(0).Rows(0)("AsignID").ToString, "")
					lnkAttachment.Text = sAttachment
				Else
					' Hides both controls when the name is empty or only whitespace.
					imgbtnAttachement.Visible = False
					lnkAttachment.Visible = False
				End If
				Page.DataBind()
			End If
		End If
	End Sub

	Private Sub lnkAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachment.Click, imgbtnAttachement.Click
		' The path is relative to the current page, and True ends the response.
		Response.Redirect("contents/Assignments/" & lnkAttachment.CommandArgument, True)
	End Sub
End Class
