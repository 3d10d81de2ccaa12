Option Strict Off
Option Explicit On 

Imports System.Web.UI
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class MgrClassAssignment
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daClassAssignment = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlInsertCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand
        Me.DsClassAssignments1 = New GalraRen.dsClassAssignments
        DirectCast(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Galraren;integrated security=SSPI;persist " & _
        "security info=False;workstation id=DEVPC;packet size=4096"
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
    ''' Page_Init runs InitializeComponent to build the adapter, its stored-procedure commands and
    ''' the connection. While the connection is still closed, it replaces the designer connection
    ''' string with the "sConnection" app setting, so every command bound to SqlConn uses the
    ''' configured database.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        If SqlConn.State = ConnectionState.Closed Then
            SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' A new session is sent to the admin login page. Response.Redirect with True ends the
    ''' response, so none of the code below runs for that request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Session.IsNewSession) Then
            Response.Redirect("../admins/Login.aspx", True)
        End If

        ' This repeats the Page_Init assignment. ConnectionString can only be changed while the
        ' connection is closed, hence the state check.
        If SqlConn.State = ConnectionState.Closed Then
            SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If
        ' Returning false from onclick cancels the postback, so lnkRemoveAttachment_Click runs
        ' only after the user confirms.
        lnkRemoveAttachment.Attributes.Add("onclick", "return confirm('Are you sure?');")
        If Not (Page.IsPostBack) Then
            ' A missing "ID" compares equal to "" in VB. Create mode leaves lblAsignID empty, and
            ' btnNewAssignment_Click later uses that emptiness to choose between insert and
            ' update.
            If Request("ID") = "" Then
                lblMessage.Text = "<strong>Create New Class Assignment</strong>"
            Else
                lblMessage.Text = "<Strong>Edit Class Assignment</Strong>"
                ' CInt throws on a non-numeric ID. The round trip normalises the value (for
                ' example "007" becomes "7"), and the label keeps the id across postbacks through
                ' view state.
                Me.lblAsignID.Text = CInt(Request("ID")).ToString
                Me.daClassAssignment.SelectCommand.Parameters("@AID").Value = CInt(Me.lblAsignID.Text)
                ' The select filters by both the assignment id and the session's class page id, so
                ' only an assignment of the current class is loaded. A missing session value
                ' converts to 0.
                Me.daClassAssignment.SelectCommand.Parameters("@ClassID").Value = CInt(Session("ClassPageID"))

                'Then we need to display current asignment
                Me.daClassAssignment.Fill(Me.DsClassAssignments1)

                ' When no row matches, the user is redirected to ClassAssignment.aspx without an
                ' ID.
                If (Me.DsClassAssignments1.Tables.Count > 0 AndAlso Me.DsClassAssignments1.Tables(0).Rows.Count > 0) Then
                    Me.EWE.HTMLValue = Me.DsClassAssignments1.Tables(0).Rows(0)("AssignmentHTML").ToString
                    Dim sTemp As String
                    sTemp = Me.DsClassAssignments1.Tables(0).Rows(0)("Attachment").ToString
                    If (sTemp.Trim.Length > 0) Then
                        Me.lnkAttachment.CommandArgument = sTemp
                        Me.imgbtnAttachement.CommandArgument = sTemp
                        ' The stored name carries "_" plus the AsignID, and it is stripped only
                        ' for display. For example, "notes_42.pdf" for AsignID 42 shows as
                        ' "notes.pdf". Every occurrence is removed, so "a_42b_42.pdf" shows as
                        ' "ab.pdf". Both CommandArguments keep the full stored name for
                        ' downloading.
                        sTemp = sTemp.Replace("_" & Me.DsClassAssignments1.Tables(0).Rows(0)("AsignID").ToString, "")
                        Me.lnkAttachment.Text = sTemp
                        Me.pnlAttachment.Visible = True
                    End If
                    ' This evaluates the page's data-binding expressions now that
                    ' DsClassAssignments1 holds the row.
                    Me.Page.DataBind()
                Else
                    Response.Redirect("ClassAssignment.aspx", True)

                End If
                'We need to load asignment
            End If
        End If
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If

    End Sub

    ''' <summary>
    ''' A title is required. After that check, an empty lblAsignID means a new assignment is
    ''' inserted; otherwise the existing one is updated.
    ''' </summary>
    Private Sub btnNewAssignment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewAssignment.Click
        If Me.txtTitle.Text.Trim.Length <= 0 Then
            Me.lblError.Text = "<p>Assignment Title was not entered!</p>"
            Me.lblError.Visible = True
            Return
        End If
        If Me.lblAsignID.Text.Trim.Length <= 0 Then
            Dim newAsignID As Integer
            Dim sqlCmd1 As New SqlCommand
            With sqlCmd1
                ' The next id is predicted as MAX+1 so the uploaded file can be named before the
                ' row exists. An empty table returns DBNull, which gives 1; a maximum of 41 gives
                ' 42. The display code removes "_" plus the row's actual AsignID, so the suffix
                ' disappears only when this prediction equals the id the insert assigns.
                .CommandText = "Select Max(AsignID) from as_ClassAssignments"
                .CommandType = CommandType.Text
                .Connection = Me.SqlConn

                If Me.SqlConn.State = ConnectionState.Closed Then
                    Me.SqlConn.Open()
                End If
                Dim objNewAsignID = .ExecuteScalar

                If IsDBNull(objNewAsignID) Then
                    newAsignID = 1
                Else
                    newAsignID = CInt(objNewAsignID) + 1
                End If
            End With
            sqlCmd1.Dispose()

            Dim sNewFileName As String = ""
            Dim sExtension As String = ""
            Dim aFile As System.Web.HttpPostedFile = Me.AttachementFile.PostedFile
            ' An upload is handled only when a file name was posted and the file has bytes. Any
            ' name that add_files.IsServerExecutable flags is rejected before anything is saved.
            If Not (aFile.FileName = "") AndAlso aFile.ContentLength > 0 Then
                sNewFileName = Path.GetFileNameWithoutExtension(aFile.FileName)
                sExtension = Path.GetExtension(aFile.FileName)
                If add_files.IsServerExecutable(Path.GetFileName(aFile.FileName)) Then
                    Me.lblError.Text = "<p>Error Occured, This file type is not allowed!</p>"
                    Me.lblError.Visible = True
                    Return
                End If
                ' For example, an upload "notes.pdf" with a predicted id of 42 is saved as
                ' "notes_42.pdf".
                sNewFileName = sNewFileName & "_" & newAsignID.ToString & sExtension
                Try
                    ' Server.MapPath("..") is the parent of this page's folder. Files land in its
                    ' contents\Assignments folder, the same place the download handlers redirect
                    ' to through "../contents/Assignments/".
                    aFile.SaveAs(Server.MapPath("..") & "\contents\Assignments\" & sNewFileName)

                Catch ex As Exception
                    Me.lblError.Text = "<p>Error Occured, Unable to upload image!</p>"
                    Me.lblError.Visible = True
                    Return
                End Try
            End If
            aFile = Nothing


            'OK, insert new assignment

            With Me.daClassAssignment.InsertCommand
                ' Values go in as entered. The dates are passed as strings (VarChar 25).
                ' @Attachment stays empty when nothing was uploaded.
                .Parameters("@ClassPageID").Value = Session("ClassPageID").ToString
                .Parameters("@AsignTitle").Value = Me.txtTitle.Text
                .Parameters("@Subject").Value = Me.txtSubject.Text
                .Parameters("@StartDate").Value = Me.txtStartDate.Text
                .Parameters("@EndDate").Value = Me.txtEndDate.Text
                .Parameters("@SubmitDate").Value = Me.txtSubmitDate.Text
                .Parameters("@Attachment").Value = sNewFileName
                .Parameters("@AssignmentHTML").Value = Me.EWE.HTMLValue

                Try
                    ' ExecuteScalar returns the first column of the first row the procedure
                    ' yields, and that value becomes the id used in the redirect. The connection
                    ' is already open from the MAX query.
                    newAsignID = CType(.ExecuteScalar(), Integer)
                    Response.Redirect("ClassAssignment.aspx?ID=" & newAsignID.ToString, True)
                Catch ex As Exception
                    Me.lblError.Text = "<p>Error Occured, Unable to create new assignment!</p>"
                    Me.lblError.Visible = True
                End Try

            End With

        Else
            'so, we update

            Dim sOldAttachment As String = ""

            ' sQuote is reused below to hold the uploaded file's extension.
            Dim sQuote As String = "'"
            Dim aFile As System.Web.HttpPostedFile = Me.AttachementFile.PostedFile
            Dim sqlCmd1 As New SqlCommand
            ' With a new upload, the handler reads the stored attachment name first, then saves
            ' the new file as name_ID.ext. Only after a successful save is the previous file
            ' considered for deletion.
            If Not (aFile.FileName = "") AndAlso aFile.ContentLength > 0 Then
                'User uploaded a "new" attachemnet
                If add_files.IsServerExecutable(Path.GetFileName(aFile.FileName)) Then
                    Me.lblError.Text = "<p>Error Occured, This file type is not allowed!</p>"
                    Me.lblError.Visible = True
                    Return
                End If

                With sqlCmd1
                    .CommandText = "Select Attachment from as_ClassAssignments where AsignID=@AsignID AND ClassPageID=@ClassPageID"
                    .Parameters.AddWithValue("@AsignID", Me.lblAsignID.Text)
                    .Parameters.AddWithValue("@ClassPageID", Session("ClassPageID").ToString)
                    .CommandType = CommandType.Text
                    .Connection = Me.SqlConn

                    If Me.SqlConn.State = ConnectionState.Closed Then
                        Me.SqlConn.Open()
                    End If
                    Dim objOldAttachment = .ExecuteScalar
                    If Not (IsDBNull(objOldAttachment)) AndAlso objOldAttachment.ToString.Trim.Length > 0 Then
                        sOldAttachment = objOldAttachment.ToString
                    End If
                End With

                Dim sPrevAttachment As String = sOldAttachment
                sOldAttachment = Path.GetFileNameWithoutExtension(aFile.FileName)
                sQuote = Path.GetExtension(aFile.FileName)
                sOldAttachment = sOldAttachment & "_" & Me.lblAsignID.Text & sQuote
                Try
                    aFile.SaveAs(Server.MapPath("..") & "\contents\Assignments\" & sOldAttachment)

                Catch ex As Exception
                    Me.lblError.Text = "<p>Error Occured, Unable to upload image!</p>"
                    Me.lblError.Visible = True
                    Return
                End Try

                ' The previous file is deleted only when its name differs ignoring case. For
                ' example, an old "notes_42.pdf" and a new "Notes.PDF" give "Notes_42.PDF", which
                ' compares equal, so nothing is deleted. SaveAs has already written to that same
                ' path, so deleting it would remove the new upload.
                If (sPrevAttachment.Trim.Length > 0) AndAlso String.Compare(sPrevAttachment, sOldAttachment, True) <> 0 Then
                    'Need to delete old attachment
                    Try
                        ' Delete failures are ignored, so a file already missing on disk does not
                        ' block the update.
                        File.Delete(Server.MapPath("..") & "\contents\Assignments\" & sPrevAttachment)
                    Catch ex As Exception

                    End Try
                End If

            Else
                'User did Not upload a new attachment
                'So we should have it in database, lets get it 
                With sqlCmd1
                    ' Without an upload, the current attachment name is re-read so the update
                    ' procedure writes it back unchanged instead of clearing it.
                    .CommandText = "Select Attachment from as_ClassAssignments where AsignID=@AsignID AND ClassPageID=@ClassPageID"
                    .Parameters.AddWithValue("@AsignID", Me.lblAsignID.Text)
                    .Parameters.AddWithValue("@ClassPageID", Session("ClassPageID").ToString)
                    .CommandType = CommandType.Text
                    .Connection = Me.SqlConn

                    If Me.SqlConn.State = ConnectionState.Closed Then
                        Me.SqlConn.Open()
                    End If
                    Dim objOldAttachment = .ExecuteScalar
                    sOldAttachment = ""
                    If Not (IsDBNull(objOldAttachment)) AndAlso objOldAttachment.ToString.Trim.Length > 0 Then
                        sOldAttachment = objOldAttachment.ToString
                    End If
                End With
            End If
            aFile = Nothing


            With Me.daClassAssignment.UpdateCommand
                .Parameters("@ClassPageID").Value = Session("ClassPageID").ToString
                .Parameters("@AsignTitle").Value = Me.txtTitle.Text
                .Parameters("@Subject").Value = Me.txtSubject.Text
                .Parameters("@StartDate").Value = Me.txtStartDate.Text
                .Parameters("@EndDate").Value = Me.txtEndDate.Text
                .Parameters("@SubmitDate").Value = Me.txtSubmitDate.Text
                .Parameters("@Attachment").Value = sOldAttachment
                .Parameters("@AssignmentHTML").Value = Me.EWE.HTMLValue
                ' The row to update is identified by the id held in lblAsignID.
                .Parameters("@Original_AsignID").Value = CInt(Me.lblAsignID.Text)

                If Me.SqlConn.State = ConnectionState.Closed Then
                    Me.SqlConn.Open()
                End If
                .Connection = Me.SqlConn

                Try
                    Dim nRet As Integer = CType(.ExecuteScalar, Integer)
                    ' On success the page reloads in edit mode for the same id.
                    Response.Redirect("ClassAssignment.aspx?ID=" & Me.lblAsignID.Text, True)
                Catch ex As Exception
                    Me.lblError.Text = "<p>Error Occured, Unable to update assignment!</p>"
                    Me.lblError.Visible = True
                End Try

            End With

        End If
        ' This is reached only when no redirect ended the request, that is, after a caught insert
        ' or update error. Early Returns skip it and rely on Page_Unload instead.
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If

    End Sub

    ''' <summary>
    ''' The handler reads the stored attachment name, deletes the file, clears the column for this
    ''' id and class, then hides the attachment panel.
    ''' </summary>
    Private Sub lnkRemoveAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRemoveAttachment.Click
        Dim sCurAttachment As String


        Dim sqlCmd1 As New SqlCommand
        With sqlCmd1
            .CommandText = "Select Attachment from as_ClassAssignments where AsignID=@AsignID AND ClassPageID=@ClassPageID"
            .Parameters.AddWithValue("@AsignID", Me.lblAsignID.Text)
            .Parameters.AddWithValue("@ClassPageID", Session("ClassPageID").ToString)
            .CommandType = CommandType.Text
            .Connection = Me.SqlConn

            If Me.SqlConn.State = ConnectionState.Closed Then
                Me.SqlConn.Open()
            End If
            Dim objOldAttachment = .ExecuteScalar
            If Not (IsDBNull(objOldAttachment)) AndAlso objOldAttachment.ToString.Trim.Length > 0 Then
                sCurAttachment = objOldAttachment.ToString
                If (sCurAttachment.Trim.Length > 0) Then
                    'Need to delete old attachment
                    Try
                        ' Delete failures are ignored so the database column is still cleared.
                        File.Delete(Server.MapPath("..") & "\contents\Assignments\" & sCurAttachment)
                    Catch ex As Exception

                    End Try

                    ' The same command object is reused, so the @AsignID and @ClassPageID
                    ' parameters added for the SELECT also bind the UPDATE.
                    .CommandText = "Update as_ClassAssignments Set Attachment='' where AsignID=@AsignID AND ClassPageID=@ClassPageID"
                    .CommandType = CommandType.Text
                    .Connection = Me.SqlConn

                    If Me.SqlConn.State = ConnectionState.Closed Then
                        Me.SqlConn.Open()
                    End If
                    .ExecuteNonQuery()
                    Me.pnlAttachment.Visible = False
                End If
            End If
        End With

        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If

    End Sub

    Private Sub imgbtnAttachement_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnAttachement.Click
        ' CommandArgument holds the full stored file name with its id suffix, restored from view
        ' state on postback.
        Response.Redirect("../contents/Assignments/" & lnkAttachment.CommandArgument, True)
    End Sub

    Private Sub lnkAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachment.Click
        ' This behaves the same as the image button: both send the browser to the stored file.
        Response.Redirect("../contents/Assignments/" & lnkAttachment.CommandArgument, True)
    End Sub

    ''' <summary>
    ''' The connection is closed at the end of every request, which covers handler paths that return
    ''' before their own close.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If Me.SqlConn.State = ConnectionState.Open Then
            Me.SqlConn.Close()
        End If
    End Sub


End Class
