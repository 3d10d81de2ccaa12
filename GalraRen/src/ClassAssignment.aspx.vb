Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Lets a user create or edit one assignment that belongs to the class page whose ID is in
''' Session("ClassPageID"), with an optional uploaded attachment. On first load the page checks that
''' this session ID points to a page whose PageType is "Class". If the request carries AsignID, it
''' fills the typed dataset through daClassAssignment and shows the stored HTML and the attachment
''' link. The text of lblAsignID carries the edited ID across postbacks and decides whether the save
''' button inserts or updates. Attachment files go under contents\Assignments in the parent folder,
''' with "_" and the assignment ID added before the extension, and the table keeps only that file
''' name.
''' </summary>
Public Class ClassAssignment
    Inherits System.Web.UI.Page

    Protected WithEvents txtTitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSubject As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtStartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEndDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSubmitDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnNewAssignment As System.Web.UI.WebControls.Button
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Only the adapter's Fill is used; its insert and update commands are run directly with
    ''' ExecuteScalar, with parameter values copied from the controls.
    ''' </summary>
    Protected WithEvents daClassAssignment As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlInsertCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlUpdateCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents AttachementFile As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents lblMessage As System.Web.UI.WebControls.Label
    Protected WithEvents lnkRemoveAttachment As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlAttachment As System.Web.UI.WebControls.Panel
    Protected WithEvents imgbtnAttachement As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachment As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Empty text means create mode; otherwise it holds the assignment ID being edited, which later
    ''' postbacks read back.
    ''' </summary>
    Protected WithEvents lblAsignID As System.Web.UI.WebControls.Label
    Protected WithEvents hlnkViewAllAssignments As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lnkBack2eClass As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' HTMLValue both shows the stored AssignmentHTML column and supplies it on save.
    ''' </summary>
    Protected WithEvents EWE As EasyWebEditorControl.EasyWebEdit
    ''' <summary>
    ''' Filled only when an existing assignment is opened; row 0 of table 0 is the single assignment
    ''' shown.
    ''' </summary>
    Protected WithEvents DsClassAssignments1 As GalraRen.dsClassAssignments
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daClassAssignment = New System.Data.SqlClient.SqlDataAdapter()
        Me.SqlInsertCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.SqlConn = New System.Data.SqlClient.SqlConnection()
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.DsClassAssignments1 = New GalraRen.dsClassAssignments()
        CType(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Galraren;integrated security=SSPI;persist" & _
        " security info=False;workstation id=WEBDEV01;packet size=4096"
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
        CType(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' The commands are built first, then the connection string is replaced with the sConnection
    ''' app setting while the connection is still closed, so the string set during construction is
    ''' not the one used.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        If SqlConn.State = ConnectionState.Closed Then SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Repeats the Init assignment; it has no effect on the result because the connection is
        ' still closed at this point.
        If SqlConn.State = ConnectionState.Closed Then SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
        ' Returning false from onclick cancels the postback, so lnkRemoveAttachment_Click runs
        ' only after the user confirms.
        lnkRemoveAttachment.Attributes.Add("onclick", "return confirm('Are you sure?');")
        If Not Page.IsPostBack Then
            ' A missing or non-numeric session value ends the request; passing True stops page
            ' execution, so the CInt below only sees a numeric value.
            If Session("ClassPageID") Is Nothing OrElse IsNumeric(Session("ClassPageID").ToString) = False Then
                Response.Redirect("default.aspx", True)
            End If
            Dim ClassPageID As Integer = CInt(Session("ClassPageID"))
            '=======================================================
            Dim sqlComm As New SqlCommand
            Dim PageType As String = ""
            With sqlComm
                ' Finds the type of the current class page, so the editor opens only for pages of
                ' type Class.
                .CommandText = "Select PageType from as_pages where ID=" & ClassPageID
                .CommandType = CommandType.Text
                .Connection = SqlConn
                If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                Dim oPageType As Object = .ExecuteScalar
                If IsDBNull(oPageType) = False Then
                    PageType = oPageType.ToString.Trim
                End If
            End With
            ' Any other type, including the empty default when the column is null, sends the user
            ' back to default.aspx.
            If PageType.Trim <> "Class" Then
                Response.Redirect("default.aspx", True)
            End If
            '=======================================================
            If Request("AsignID") = "" Then
                lblMessage.Text = "<strong>" & "Create New Class Assignment" & "</strong>"
            Else
                lblMessage.Text = "<Strong>Edit Class Assignment</Strong>"
                lblAsignID.Text = Request("AsignID").ToString.Trim
                ' The class page is passed along with the assignment ID, so the select is tied to
                ' the current session's class.
                daClassAssignment.SelectCommand.Parameters("@AID").Value = CInt(lblAsignID.Text)
                daClassAssignment.SelectCommand.Parameters("@ClassID").Value = CInt(Session("ClassPageID"))
                daClassAssignment.Fill(DsClassAssignments1)
                ' When no row comes back, the page reloads without AsignID, which puts it in
                ' create mode.
                If DsClassAssignments1.Tables.Count > 0 AndAlso DsClassAssignments1.Tables(0).Rows.Count > 0 Then
                    EWE.HTMLValue = DsClassAssignments1.Tables(0).Rows(0).Item("AssignmentHTML").ToString
                    Dim Attachement As String = DsClassAssignments1.Tables(0).Rows(0).Item("Attachment").ToString
                    If Attachement.Trim.Length > 0 Then
                        lnkAttachment.CommandArgument = Attachement
                        imgbtnAttachement.CommandArgument = Attachement
                        ' The suffix added at upload is stripped for display only. For example,
                        ' "notes_12.pdf" with AsignID 12 shows as "notes.pdf", while
                        ' CommandArgument keeps the full name for the download redirect.
                        Attachement = Attachement.Replace("_" & DsClassAssignments1.Tables(0).Rows(0).Item("AsignID").ToString, "")
                        lnkAttachment.Text = Attachement
                        pnlAttachment.Visible = True
                    End If
                    ' Binding runs after the row is loaded, so the page's binding expressions see
                    ' the filled dataset.
                    Page.DataBind()
                Else
                    Response.Redirect("ClassAssignment.aspx", True)
                End If
            End If 'If Request("AsignID") = "" Then
        End If 'If Not Page.IsPostBack Then
        ' Closes the connection that the page-type check opened; Page_Unload closes it again if
        ' needed.
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub

    Private Sub btnNewAssignment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewAssignment.Click
        ' The title is the only required field; the dates are passed on as plain text.
        If txtTitle.Text.Trim.Length <= 0 Then
            lblError.Text = "<p>Assignment Title was not entered!</p>"
            lblError.Visible = True
            Exit Sub
        End If
        If lblAsignID.Text.Trim.Length <= 0 Then
            Dim NewID As Integer
            Dim sqlComm As New SqlCommand
            Dim FileName, FileExt As String
            With sqlComm
                ' The next ID is used only to name the uploaded file before the row exists. A
                ' maximum of 41 gives 42, and an empty table returns DBNull, which gives 1.
                .CommandText = "Select Max(AsignID) from as_ClassAssignments"
                .CommandType = CommandType.Text
                .Connection = SqlConn
                If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                Dim oID As Object = .ExecuteScalar
                If IsDBNull(oID) Then
                    NewID = 1
                Else
                    NewID = CInt(oID) + 1
                End If
            End With
            sqlComm.Dispose()
            FileName = ""
            FileExt = ""
            '==================================================================
            Dim ImageUp As System.Web.HttpPostedFile = AttachementFile.PostedFile
            ' An empty file input posts no file name and zero length, so nothing is saved and
            ' Attachment is stored as "".
            If ImageUp.FileName <> "" AndAlso ImageUp.ContentLength > 0 Then
                FileName = System.IO.Path.GetFileNameWithoutExtension(ImageUp.FileName)
                FileExt = System.IO.Path.GetExtension(ImageUp.FileName)
                ' The file type is checked before anything is written to disk or inserted.
                If add_files.IsServerExecutable(System.IO.Path.GetFileName(ImageUp.FileName)) Then
                    lblError.Text = "<p>Error Occured, This file type is not allowed!</p>"
                    lblError.Visible = True
                    Exit Sub
                End If
                ' For example, "report.doc" with NewID 42 becomes "report_42.doc"; Page_Load later
                ' strips "_42" for display.
                FileName = FileName & "_" & NewID.ToString & FileExt
                Try
                    ' If saving fails, the handler exits before the insert, so no row names a file
                    ' that was not written.
                    ImageUp.SaveAs(Server.MapPath("..") & "\contents\Assignments\" & FileName)
                Catch ex As Exception
                    lblError.Text = "<p>Error Occured, Unable to upload image!</p>"
                    lblError.Visible = True
                    Exit Sub
                End Try
            End If
            ImageUp = Nothing
            '=======================================================================
            Dim sqlInsert As SqlCommand = daClassAssignment.InsertCommand
            sqlInsert.Parameters("@ClassPageID").Value = CInt(Session("ClassPageID"))
            sqlInsert.Parameters("@AsignTitle").Value = txtTitle.Text
            sqlInsert.Parameters("@Subject").Value = txtSubject.Text
            sqlInsert.Parameters("@StartDate").Value = txtStartDate.Text
            sqlInsert.Parameters("@EndDate").Value = txtEndDate.Text
            sqlInsert.Parameters("@SubmitDate").Value = txtSubmitDate.Text
            sqlInsert.Parameters("@Attachment").Value = FileName
            sqlInsert.Parameters("@AssignmentHTML").Value = EWE.HTMLValue
            Try
                ' The scalar result from InsClassAssignment replaces the precomputed ID and
                ' becomes the ID in the redirect, which reopens the page in edit mode.
                NewID = sqlInsert.ExecuteScalar
                Response.Redirect("ClassAssignment.aspx?AsignID=" & NewID.ToString, True)
            Catch ex As Exception
                lblError.Text = "<p>Error Occured, Unable to create new assignment!</p>"
                lblError.Visible = True
            End Try
            sqlInsert = Nothing
        Else
            Dim Attachm As String = ""
            Dim cExt As String = "'"
            Dim ImageUp As System.Web.HttpPostedFile = AttachementFile.PostedFile
            Dim sqlComm As New SqlCommand
            ' A new upload replaces the current attachment: the old file is looked up and deleted
            ' first, then the new one is saved under the same naming rule.
            If ImageUp.FileName <> "" AndAlso ImageUp.ContentLength > 0 Then
                If add_files.IsServerExecutable(System.IO.Path.GetFileName(ImageUp.FileName)) Then
                    lblError.Text = "<p>Error Occured, This file type is not allowed!</p>"
                    lblError.Visible = True
                    Exit Sub
                End If
                With sqlComm
                    ' Filtering on the session's class page means an ID from another class returns
                    ' no row, so no file is deleted.
                    .CommandText = "Select Attachment from as_ClassAssignments where AsignID=@AsignID AND ClassPageID=" & CInt(Session("ClassPageID"))
                    .Parameters.Add("@AsignID", SqlDbType.Int).Value = CInt(lblAsignID.Text)
                    .CommandType = CommandType.Text
                    .Connection = SqlConn
                    If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                    Dim oAttachement As Object = .ExecuteScalar
                    If IsDBNull(oAttachement) = False AndAlso oAttachement.ToString.Trim.Length > 0 Then
                        Attachm = oAttachement.ToString
                        If Attachm.Trim.Length > 0 Then
                            Try
                                ' Errors while deleting are ignored, so a file that is already
                                ' gone does not block the update.
                                System.IO.File.Delete(Server.MapPath("..") & "\contents\Assignments\" & Attachm)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End With
                Attachm = System.IO.Path.GetFileNameWithoutExtension(ImageUp.FileName)
                cExt = System.IO.Path.GetExtension(ImageUp.FileName)
                ' For example, "slides.ppt" for assignment 7 becomes "slides_7.ppt".
                Attachm = Attachm & "_" & lblAsignID.Text & cExt
                ' Save errors are swallowed, so the row below still records the new name.
                Try
                    ImageUp.SaveAs(Server.MapPath("..") & "\contents\Assignments\" & Attachm)
                Catch ex As Exception
                End Try
            Else
                ' With no new upload, the stored name is read back so the update keeps the
                ' existing attachment rather than clearing it.
                With sqlComm
                    .CommandText = "Select Attachment from as_ClassAssignments where AsignID=@AsignID AND ClassPageID=" & CInt(Session("ClassPageID"))
                    .Parameters.Add("@AsignID", SqlDbType.Int).Value = CInt(lblAsignID.Text)
                    .CommandType = CommandType.Text
                    .Connection = SqlConn
                    If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                    Dim oAttachement As Object = .ExecuteScalar
                    Attachm = ""
                    If IsDBNull(oAttachement) = False AndAlso oAttachement.ToString.Trim.Length > 0 Then
                        Attachm = oAttachement.ToString
                    End If
                End With
            End If
            ImageUp = Nothing
            ' Every column is rewritten from the current control values; @Original_AsignID selects
            ' the row to change.
            With daClassAssignment.UpdateCommand
                .Parameters("@ClassPageID").Value = CInt(Session("ClassPageID"))
                .Parameters("@AsignTitle").Value = txtTitle.Text
                .Parameters("@Subject").Value = txtSubject.Text
                .Parameters("@StartDate").Value = txtStartDate.Text
                .Parameters("@EndDate").Value = txtEndDate.Text
                .Parameters("@SubmitDate").Value = txtSubmitDate.Text
                .Parameters("@Attachment").Value = Attachm
                .Parameters("@AssignmentHTML").Value = EWE.HTMLValue
                .Parameters("@Original_AsignID").Value = CInt(lblAsignID.Text)
                ' Opens the connection only if the attachment lookup did not already open it,
                ' since ExecuteScalar needs an open connection.
                If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                .Connection = SqlConn
                Dim Result As Integer
                Try
                    Result = .ExecuteScalar
                    ' Redirecting to the same ID reloads the saved values through the non-postback
                    ' path in Page_Load.
                    Response.Redirect("ClassAssignment.aspx?AsignID=" & lblAsignID.Text, True)
                Catch ex As Exception
                    lblError.Text = "<p>Error Occured, Unable to update assignment!</p>"
                    lblError.Visible = True
                End Try
            End With
        End If 'If lblAsignID.Text.Trim.Length <= 0 Then
        ' Reached when validation passed but a save failed and no redirect happened.
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub

    ''' <summary>
    ''' Removes the attachment file, then clears the column, checking the same ID and class page
    ''' filter in both steps.
    ''' </summary>
    Private Sub lnkRemoveAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRemoveAttachment.Click
        Dim sqlComm As New SqlCommand
        With sqlComm
            .CommandText = "Select Attachment from as_ClassAssignments where AsignID=@AsignID AND ClassPageID=" & CInt(Session("ClassPageID"))
            .Parameters.Add("@AsignID", SqlDbType.Int).Value = CInt(lblAsignID.Text)
            .CommandType = CommandType.Text
            .Connection = SqlConn
            If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
            Dim oAttachement As Object = .ExecuteScalar
            If IsDBNull(oAttachement) = False AndAlso oAttachement.ToString.Trim.Length > 0 Then
                Dim Attachm As String = oAttachement.ToString
                If Attachm.Trim.Length > 0 Then
                    Try
                        ' A failed delete is ignored, so the column is still cleared even if the
                        ' file remains.
                        System.IO.File.Delete(Server.MapPath("..") & "\contents\Assignments\" & Attachm)
                    Catch ex As Exception
                    End Try
                    ' The same command is reused, so the @AsignID parameter added above still
                    ' applies to the update.
                    .CommandText = "Update as_ClassAssignments Set Attachment='' where AsignID=@AsignID AND ClassPageID=" & CInt(Session("ClassPageID"))
                    .CommandType = CommandType.Text
                    .Connection = SqlConn
                    If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                    .ExecuteNonQuery()
                    ' Hides the attachment panel on this response without reloading the page.
                    pnlAttachment.Visible = False
                End If
            End If
        End With
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub

    Private Sub imgbtnAttachement_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnAttachement.Click
        ' The link and the image button lead to the same URL, built from the full stored file name
        ' that Page_Load put in CommandArgument and that later postbacks read back.
        Response.Redirect("../contents/Assignments/" & lnkAttachment.CommandArgument, True)
    End Sub

    Private Sub lnkAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachment.Click
        Response.Redirect("../contents/Assignments/" & lnkAttachment.CommandArgument, True)
    End Sub

    Private Sub lnkBack2eClass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkBack2eClass.Click
        ' Returns to the content manager for the current class page; without the end-response
        ' argument, the rest of the page lifecycle still runs.
        Response.Redirect("MgrContent.aspx?Level=2&ID=" & Session("ClassPageID").ToString)
    End Sub

    ''' <summary>
    ''' A last close for any path that left the connection open, such as an exception raised between
    ''' open and close in the handlers.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub
End Class
