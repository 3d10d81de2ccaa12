Option Strict Off
Imports System.Web.UI.WebControls

''' <summary>
''' Lists teacher records from the GetTeacherInfo stored procedure in a paged, sortable DataGrid and
''' deletes the teachers ticked in it. Each handler that shows rows refills DsTeachers1 through
''' daTeachers and rebinds DG_Teachers. ViewState keeps the sort column and direction, so paging and
''' deleting keep the order the user chose. Deletion runs its own text commands on SqlConn, removing
''' each teacher's picture file before the teacher's row, then reloads the grid. Page_Init and
''' Page_Load replace the designer connection string with the sConnection app setting, and
''' Page_Unload closes the connection if it is still open.
''' </summary>
Public Class MgrTeachers
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daTeachers = New System.Data.SqlClient.SqlDataAdapter
        Me.cndDelete = New System.Data.SqlClient.SqlCommand
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.cmdInsert = New System.Data.SqlClient.SqlCommand
        Me.cmdSelect = New System.Data.SqlClient.SqlCommand
        Me.cmdUpdate = New System.Data.SqlClient.SqlCommand
        Me.DsTeachers1 = New dsTeachers
        CType(Me.DsTeachers1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'daTeachers
        '
        Me.daTeachers.DeleteCommand = Me.cndDelete
        Me.daTeachers.InsertCommand = Me.cmdInsert
        Me.daTeachers.SelectCommand = Me.cmdSelect
        Me.daTeachers.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetTeacherInfo", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("LoginName", "LoginName"), New System.Data.Common.DataColumnMapping("Password", "Password"), New System.Data.Common.DataColumnMapping("Title", "Title"), New System.Data.Common.DataColumnMapping("FirstName", "FirstName"), New System.Data.Common.DataColumnMapping("MiddleName", "MiddleName"), New System.Data.Common.DataColumnMapping("LastName", "LastName"), New System.Data.Common.DataColumnMapping("Room", "Room"), New System.Data.Common.DataColumnMapping("Address1", "Address1"), New System.Data.Common.DataColumnMapping("Address2", "Address2"), New System.Data.Common.DataColumnMapping("Telephone", "Telephone"), New System.Data.Common.DataColumnMapping("CellPhone", "CellPhone"), New System.Data.Common.DataColumnMapping("Fax", "Fax"), New System.Data.Common.DataColumnMapping("Website", "Website"), New System.Data.Common.DataColumnMapping("ZipCode", "ZipCode"), New System.Data.Common.DataColumnMapping("City", "City"), New System.Data.Common.DataColumnMapping("State", "State"), New System.Data.Common.DataColumnMapping("Country", "Country"), New System.Data.Common.DataColumnMapping("PicturePath", "PicturePath"), New System.Data.Common.DataColumnMapping("Description", "Description"), New System.Data.Common.DataColumnMapping("GradeLevel", "GradeLevel"), New System.Data.Common.DataColumnMapping("Education", "Education"), New System.Data.Common.DataColumnMapping("Experience", "Experience"), New System.Data.Common.DataColumnMapping("Catechesis", "Catechesis"), New System.Data.Common.DataColumnMapping("PersonalReflection", "PersonalReflection")}), New System.Data.Common.DataTableMapping("Table1", "Table1", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("LoginName", "LoginName"), New System.Data.Common.DataColumnMapping("Password", "Password"), New System.Data.Common.DataColumnMapping("Title", "Title"), New System.Data.Common.DataColumnMapping("FirstName", "FirstName"), New System.Data.Common.DataColumnMapping("MiddleName", "MiddleName"), New System.Data.Common.DataColumnMapping("LastName", "LastName"), New System.Data.Common.DataColumnMapping("Room", "Room"), New System.Data.Common.DataColumnMapping("Address1", "Address1"), New System.Data.Common.DataColumnMapping("Address2", "Address2"), New System.Data.Common.DataColumnMapping("Telephone", "Telephone"), New System.Data.Common.DataColumnMapping("CellPhone", "CellPhone"), New System.Data.Common.DataColumnMapping("Fax", "Fax"), New System.Data.Common.DataColumnMapping("Website", "Website"), New System.Data.Common.DataColumnMapping("ZipCode", "ZipCode"), New System.Data.Common.DataColumnMapping("City", "City"), New System.Data.Common.DataColumnMapping("State", "State"), New System.Data.Common.DataColumnMapping("Country", "Country"), New System.Data.Common.DataColumnMapping("PicturePath", "PicturePath"), New System.Data.Common.DataColumnMapping("Description", "Description"), New System.Data.Common.DataColumnMapping("GradeLevel", "GradeLevel"), New System.Data.Common.DataColumnMapping("Education", "Education"), New System.Data.Common.DataColumnMapping("Experience", "Experience"), New System.Data.Common.DataColumnMapping("Catechesis", "Catechesis"), New System.Data.Common.DataColumnMapping("PersonalReflection", "PersonalReflection")})})
        Me.daTeachers.UpdateCommand = Me.cmdUpdate
        '
        'cndDelete
        '
        Me.cndDelete.CommandText = "[DelTeacherInfo]"
        Me.cndDelete.CommandType = System.Data.CommandType.StoredProcedure
        Me.cndDelete.Connection = Me.SqlConn
        Me.cndDelete.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cndDelete.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_LoginName", System.Data.SqlDbType.VarChar, 50, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "LoginName", System.Data.DataRowVersion.Original, Nothing))
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=Localhost;initial catalog=Galraren;persist security info=False;user" & _
        " id=sa;packet size=4096"
        '
        'cmdInsert
        '
        Me.cmdInsert.CommandText = "[InsTeacherInfo]"
        Me.cmdInsert.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdInsert.Connection = Me.SqlConn
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LoginName", System.Data.SqlDbType.VarChar, 50, "LoginName"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Password", System.Data.SqlDbType.VarChar, 50, "Password"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Title", System.Data.SqlDbType.VarChar, 10, "Title"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@FirstName", System.Data.SqlDbType.VarChar, 255, "FirstName"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@MiddleName", System.Data.SqlDbType.VarChar, 255, "MiddleName"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LastName", System.Data.SqlDbType.VarChar, 255, "LastName"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Room", System.Data.SqlDbType.VarChar, 255, "Room"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Address1", System.Data.SqlDbType.VarChar, 255, "Address1"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Address2", System.Data.SqlDbType.VarChar, 255, "Address2"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Telephone", System.Data.SqlDbType.VarChar, 50, "Telephone"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@CellPhone", System.Data.SqlDbType.VarChar, 50, "CellPhone"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Fax", System.Data.SqlDbType.VarChar, 50, "Fax"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Website", System.Data.SqlDbType.VarChar, 255, "Website"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ZipCode", System.Data.SqlDbType.VarChar, 10, "ZipCode"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@City", System.Data.SqlDbType.VarChar, 50, "City"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Country", System.Data.SqlDbType.VarChar, 50, "Country"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PicturePath", System.Data.SqlDbType.VarChar, 255, "PicturePath"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Description", System.Data.SqlDbType.VarChar, 2147483647, "Description"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@GradeLevel", System.Data.SqlDbType.VarChar, 50, "GradeLevel"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Education", System.Data.SqlDbType.Text, 0, "Education"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Experience", System.Data.SqlDbType.VarChar, 100, "Experience"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Catechesis", System.Data.SqlDbType.VarChar, 100, "Catechesis"))
        Me.cmdInsert.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PersonalReflection", System.Data.SqlDbType.Text, 0, "PersonalReflection"))
        '
        'cmdSelect
        '
        Me.cmdSelect.CommandText = "[GetTeacherInfo]"
        Me.cmdSelect.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdSelect.Connection = Me.SqlConn
        Me.cmdSelect.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdSelect.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ID", System.Data.SqlDbType.VarChar, 10))
        '
        'cmdUpdate
        '
        Me.cmdUpdate.CommandText = "[SetTeacherInfo]"
        Me.cmdUpdate.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdUpdate.Connection = Me.SqlConn
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Password", System.Data.SqlDbType.VarChar, 50, "Password"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Title", System.Data.SqlDbType.VarChar, 10, "Title"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@FirstName", System.Data.SqlDbType.VarChar, 255, "FirstName"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@MiddleName", System.Data.SqlDbType.VarChar, 255, "MiddleName"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LastName", System.Data.SqlDbType.VarChar, 255, "LastName"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Room", System.Data.SqlDbType.VarChar, 255, "Room"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Address1", System.Data.SqlDbType.VarChar, 255, "Address1"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Address2", System.Data.SqlDbType.VarChar, 255, "Address2"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Telephone", System.Data.SqlDbType.VarChar, 50, "Telephone"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@CellPhone", System.Data.SqlDbType.VarChar, 50, "CellPhone"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Fax", System.Data.SqlDbType.VarChar, 50, "Fax"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Website", System.Data.SqlDbType.VarChar, 255, "Website"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ZipCode", System.Data.SqlDbType.VarChar, 10, "ZipCode"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@City", System.Data.SqlDbType.VarChar, 50, "City"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Country", System.Data.SqlDbType.VarChar, 50, "Country"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PicturePath", System.Data.SqlDbType.VarChar, 255, "PicturePath"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Description", System.Data.SqlDbType.VarChar, 2147483647, "Description"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@GradeLevel", System.Data.SqlDbType.VarChar, 50, "GradeLevel"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Education", System.Data.SqlDbType.Text, 0, "Education"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Experience", System.Data.SqlDbType.VarChar, 100, "Experience"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Catechesis", System.Data.SqlDbType.VarChar, 100, "Catechesis"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PersonalReflection", System.Data.SqlDbType.Text, 0, "PersonalReflection"))
        Me.cmdUpdate.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_LoginName", System.Data.SqlDbType.VarChar, 50, "LoginName"))
        '
        'DsTeachers1
        '
        Me.DsTeachers1.DataSetName = "dsTeachers"
        Me.DsTeachers1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsTeachers1.Namespace = "http://www.tempuri.org/dsTeachers.xsd"
        CType(Me.DsTeachers1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Protected WithEvents cmdUpdate As System.Data.SqlClient.SqlCommand
    Protected WithEvents cndDelete As System.Data.SqlClient.SqlCommand
    Protected WithEvents DG_Teachers As System.Web.UI.WebControls.DataGrid
    Protected WithEvents cmdInsert As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdSelect As System.Data.SqlClient.SqlCommand
    Protected WithEvents lnkExport As System.Web.UI.WebControls.LinkButton
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents daTeachers As System.Data.SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Page fields are rebuilt on each request, so this dataset holds rows only after a handler in
    ''' the current request has called Fill.
    ''' </summary>
    Protected WithEvents DsTeachers1 As dsTeachers

#End Region
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' ConnectionString can be set only while the connection is closed (State 0).
        If SqlConn.State = 0 Then
            SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Repeats the Page_Init assignment, and like it, the assignment is made only while the
        ' connection is closed.
        If SqlConn.State = 0 Then
            SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If
        ' Only the first request loads and binds here; on postback the grid comes back from view
        ' state and the event handlers refill it.
        If Not Page.IsPostBack Then

            daTeachers.SelectCommand.Parameters("@ID").Value = ""


            ' Fill opens SqlConn if it is closed and closes it again afterwards, so nothing here
            ' has to manage the connection.
            daTeachers.Fill(DsTeachers1)

            ' No sort is stored on the first load, so rows appear in the order the procedure
            ' returns them.
            DG_Teachers.DataSource = New DataView(DsTeachers1.Tables(0))
            DG_Teachers.DataBind()


        End If
    End Sub

    Private Sub DG_Teachers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DG_Teachers.SelectedIndexChanged

    End Sub

    Private Sub DG_Teachers_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DG_Teachers.PageIndexChanged
        ' The new page index must be set before DataBind, or the grid would render the old page.
        DG_Teachers.CurrentPageIndex = e.NewPageIndex
        daTeachers.SelectCommand.Parameters("@ID").Value = ""
        daTeachers.Fill(DsTeachers1)
        ' With no sort stored, the sort string is empty and rows keep their fill order.
        DG_Teachers.DataSource = New DataView(DsTeachers1.Tables(0), "", ViewState("SortBy") & ViewState("Direction"), DataViewRowState.CurrentRows)
        DG_Teachers.DataBind()
    End Sub

    Private Sub DG_Teachers_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_Teachers.ItemCreated

        If (e.Item.ItemType = ListItemType.Footer) Then
            ' The button is rebuilt whenever the footer is created, so it exists on postback to
            ' raise DeleteAllSelected.
            Dim deleteButton As New Button
            With deleteButton
                .ID = "DeleteSelected"
                ' Cancel makes confirm return false, which stops the postback.
                .Attributes.Add("onclick", "return confirm('Are you sure ?');")
                .CommandName = "DeleteAllSelected"
                .Text = "Delete Selected"
                .Font.Name = "Verdana"
                .ToolTip = "Click this to delete all selected records"
            End With
            ' The button goes into the second footer cell, so the grid needs at least two columns.
            e.Item.Cells(1).Controls.Add(deleteButton)
        End If

        If (e.Item.ItemType = ListItemType.Pager) Then
            ' The pager is hidden only when all rows fit on one page. With PageSize 10, 10 rows
            ' hide it but 11 rows still show it.
            If (DsTeachers1.Tables(0).Rows.Count <= DG_Teachers.PageSize) Then
                e.Item.Visible = False
            End If
        End If
    End Sub

    Private Sub DG_Teachers_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Teachers.ItemCommand
        If (e.CommandName = "DeleteAllSelected") Then
            Dim dgi As DataGridItem
            ' Items holds only the rows on the current page, so ticks are read from the visible
            ' page alone.
            For Each dgi In DG_Teachers.Items
                If (dgi.ItemType = ListItemType.Item) Or (dgi.ItemType = ListItemType.AlternatingItem) Then
                    ' The checkbox must stay at Controls(1) of the first cell, and its ToolTip
                    ' must hold the teacher's LoginName, which keys both queries below.
                    Dim chkSelect As CheckBox = CType(dgi.Cells(0).Controls(1), CheckBox)
                    If (chkSelect.Checked) Then
                        Dim c As New SqlClient.SqlCommand
                        With c
                            .CommandText = "Select PicturePath from as_Teachers where LoginName=@LoginName"
                            ' The ToolTip value is bound to @LoginName as a parameter rather than
                            ' pasted into the SQL text.
                            .Parameters.Add(New SqlClient.SqlParameter("@LoginName", SqlDbType.VarChar, 50)).Value = chkSelect.ToolTip.ToString
                            .CommandType = CommandType.Text
                            .Connection = SqlConn
                            ' One connection is opened for all selected teachers and closed at the
                            ' end of this handler.
                            If SqlConn.State = ConnectionState.Closed Then
                                SqlConn.Open()
                            End If
                        End With
                        ' The picture path is read before the row is deleted, since it is looked
                        ' up from that row.
                        Dim f As Object = c.ExecuteScalar
                        If Not IsDBNull(f) Then
                            If f.ToString.Trim.Length > 0 Then
                                Try
                                    ' A failed file delete is swallowed, so the database row is
                                    ' still removed.
                                    System.IO.File.Delete(Server.MapPath("..") & "/contents/teachers/" & f.ToString)
                                Catch ex As Exception
                                End Try

                            End If
                        End If

                        ' The same command is reused, so @LoginName still holds this teacher's
                        ' name.
                        c.CommandText = "Delete from as_Teachers where LoginName=@LoginName"

                        Try
                            ' A failed delete is swallowed and the loop moves on to the next
                            ' selected teacher.
                            c.ExecuteNonQuery()
                        Catch ex As Exception
                        End Try

                        ' The command goes out of scope here, and the next selected teacher gets a
                        ' fresh command.
                        c = Nothing
                    End If
                End If

            Next

            ' Reloads after all deletes so the grid and the pager's row count reflect the removed
            ' teachers.
            daTeachers.SelectCommand.Parameters("@ID").Value = ""
            daTeachers.Fill(DsTeachers1)
            ' If deleting emptied the current page, the index moves to the last page that still
            ' has rows. With PageSize 10, page index 2 and 20 rows left, 2*10 >= 20, so the index
            ' becomes (20-1)\10 = 1.
            If DG_Teachers.CurrentPageIndex > 0 AndAlso DG_Teachers.CurrentPageIndex * DG_Teachers.PageSize >= DsTeachers1.Tables(0).Rows.Count Then
                DG_Teachers.CurrentPageIndex = Math.Max(0, (DsTeachers1.Tables(0).Rows.Count - 1) \ DG_Teachers.PageSize)
            End If
            ' Uses the stored sort so the reloaded grid keeps the user's chosen order.
            DG_Teachers.DataSource = New DataView(DsTeachers1.Tables(0), "", ViewState("SortBy") & ViewState("Direction"), DataViewRowState.CurrentRows)
            DG_Teachers.DataBind()

        Else
        End If
        ' Only the delete loop opens the connection by hand; this closes it whether or not a
        ' delete command ran.
        If SqlConn.State = 1 Then
            SqlConn.Close()
        End If
    End Sub

    Private Sub DG_Teachers_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DG_Teachers.SortCommand
        ' The dataset is empty at the start of a postback, so it is refilled before sorting.
        daTeachers.SelectCommand.Parameters("@ID").Value = ""
        daTeachers.Fill(DsTeachers1)

        ' Establish the slq to use for sorting
        ' Store the column sorted by in the ViewState
        ViewState("SortBy") = e.SortExpression
        ' Each sort click flips the direction: empty or DESC becomes ASC, and ASC becomes DESC.
        ' This happens even when a different column is clicked. The spaces let "LastName" & " DESC
        ' " form a valid sort string.
        If (CStr(ViewState("Direction")) = "") Then
            ViewState("Direction") = " ASC "
        ElseIf (CStr(ViewState("Direction")).Trim = "ASC") Then
            ViewState("Direction") = " DESC "
        Else
            ViewState("Direction") = " ASC "
        End If

        ' Uses the new sort expression straight from the event, which is the same value just
        ' stored in ViewState("SortBy").
        DG_Teachers.DataSource = New DataView(DsTeachers1.Tables(0), "", e.SortExpression & ViewState("Direction"), DataViewRowState.CurrentRows)
        DG_Teachers.DataBind()
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        ' Closes any connection still open if a handler returned without closing it; State 1 is
        ' ConnectionState.Open.
        If SqlConn.State = 1 Then
            SqlConn.Close()
        End If
    End Sub
End Class
