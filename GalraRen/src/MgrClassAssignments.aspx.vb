''' <summary>
''' Lists the assignments of the class page whose ID is held in session ClassPageID. The manager can
''' sort and page the list, and delete checked rows together with their attachment files. Every path
''' reloads the whole list through daClassAssignments into DsClassAssignments1 and binds a DataView
''' over it. The sort column and direction are kept in ViewState, so paging and deleting keep the
''' chosen order. The shared SqlConn takes its connection string from the sConnection setting and is
''' closed at the end of Load, ItemCommand and Unload.
''' </summary>
Public Class ClassAssignments
    Inherits System.Web.UI.Page

    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Shared by the adapter's select command and by the ad hoc PageType and delete commands, so
    ''' they all run against the same database.
    ''' </summary>
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents daClassAssignments As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents DG_Assignments As System.Web.UI.WebControls.DataGrid
    Protected WithEvents DsClassAssignments1 As GalraRen.dsClassAssignments

    Protected WithEvents hlnkNewAssignment As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lnkBack2eClass As System.Web.UI.WebControls.LinkButton

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daClassAssignments = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.DsClassAssignments1 = New GalraRen.dsClassAssignments
        CType(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'daClassAssignments
        '
        Me.daClassAssignments.SelectCommand = Me.SqlSelectCommand1
        Me.daClassAssignments.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetClassAssignment", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("AsignID", "AsignID"), New System.Data.Common.DataColumnMapping("ClassPageID", "ClassPageID"), New System.Data.Common.DataColumnMapping("AsignTitle", "AsignTitle"), New System.Data.Common.DataColumnMapping("Subject", "Subject"), New System.Data.Common.DataColumnMapping("StartDate", "StartDate"), New System.Data.Common.DataColumnMapping("EndDate", "EndDate"), New System.Data.Common.DataColumnMapping("SubmitDate", "SubmitDate"), New System.Data.Common.DataColumnMapping("Attachment", "Attachment"), New System.Data.Common.DataColumnMapping("AssignmentHTML", "AssignmentHTML")}), New System.Data.Common.DataTableMapping("Table1", "Table1", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("AsignID", "AsignID"), New System.Data.Common.DataColumnMapping("ClassPageID", "ClassPageID"), New System.Data.Common.DataColumnMapping("AsignTitle", "AsignTitle"), New System.Data.Common.DataColumnMapping("Subject", "Subject"), New System.Data.Common.DataColumnMapping("StartDate", "StartDate"), New System.Data.Common.DataColumnMapping("EndDate", "EndDate"), New System.Data.Common.DataColumnMapping("SubmitDate", "SubmitDate"), New System.Data.Common.DataColumnMapping("Attachment", "Attachment"), New System.Data.Common.DataColumnMapping("AssignmentHTML", "AssignmentHTML")})})
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "[GetClassAssignment]"
        Me.SqlSelectCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlSelectCommand1.Connection = Me.SqlConn
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@AID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ClassID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Galraren;integrated security=SSPI;persist " & _
            "security info=False;workstation id=devhost.example;packet size=4096"
        '
        'DsClassAssignments1
        '
        Me.DsClassAssignments1.DataSetName = "dsClassAssignments"
        Me.DsClassAssignments1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsClassAssignments1.Namespace = "http://www.tempuri.org/dsClassAssignments.xsd"
        CType(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    Private _PageID As Integer
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' Replaces the designer connection string with the configured one. This is done only while
        ' closed, because a SqlConnection refuses a new connection string once it is open.
        If SqlConn.State = ConnectionState.Closed Then SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If SqlConn.State = ConnectionState.Closed Then SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        If Not Page.IsPostBack Then
            ' A missing or non-numeric session value sends the user away. Redirect with True ends
            ' the request, so the CInt below never sees a bad value.
            If Session("ClassPageID") Is Nothing OrElse Not IsNumeric(Session("ClassPageID").ToString) Then
                Response.Redirect("default.aspx", True)
            End If
            Dim iPage As Integer = CInt(Session("ClassPageID"))
            Dim _Command As New System.Data.SqlClient.SqlCommand
            Dim PType As String = ""
            With _Command
                .CommandText = "Select PageType from as_pages where ID=" & iPage
                .CommandType = CommandType.Text
                .Connection = SqlConn
                If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                Dim myType As Object = .ExecuteScalar
                ' A missing page or a null PageType leaves PType empty, which then fails the Class
                ' check.
                If Not myType Is Nothing AndAlso Not IsDBNull(myType) Then
                    PType = myType.ToString.Trim
                End If
            End With
            If PType.Trim <> "Class" Then
                Response.Redirect("default.aspx", True)
            End If

            ' Uses the same parameter pair as paging, sorting and deleting, so every binding shows
            ' the same rows.
            daClassAssignments.SelectCommand.Parameters("@ClassID").Value = Session("ClassPageID")
            daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
            daClassAssignments.Fill(DsClassAssignments1)
            ' The first bind has no sort expression yet, so rows appear in the order the procedure
            ' returns them.
            DG_Assignments.DataSource = New DataView(DsClassAssignments1.Tables("GetClassAssignment"))
            DG_Assignments.DataBind()
        End If
        ' Closes the connection opened for the PageType query; Fill leaves a connection open when
        ' it was already open.
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub

    ''' <summary>
    ''' Runs for each grid row whenever rows are built, including on postback from view state. The
    ''' footer button therefore exists again and can raise its command.
    ''' </summary>
    Private Sub DG_Assignments_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_Assignments.ItemCreated
        If e.Item.ItemType = ListItemType.Footer Then
            Dim btn As New System.Web.UI.WebControls.Button
            With btn
                .ID = "DeleteSelected"
                ' Returning false from the confirm dialog cancels the postback, so nothing is
                ' deleted.
                .Attributes.Add("onclick", "return confirm('Are you sure ?');")
                ' The button bubbles up as DG_Assignments.ItemCommand under this name, where the
                ' deletion happens.
                .CommandName = "DeleteAllSelected"
                .Text = "Delete Selected"
                .Font.Name = "Verdana"
                .ToolTip = "Click this to delete all selected assignments"
            End With
            ' Places the button in the footer's second cell, so the grid needs at least two
            ' columns.
            CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(1).Controls.Add(btn)
        End If

        If e.Item.ItemType = ListItemType.Pager Then
            ' Hides the pager when the whole list fits on one page. With PageSize 10, 10 rows hide
            ' it, but 11 rows still show it.
            If Not DsClassAssignments1 Is Nothing AndAlso DsClassAssignments1.Tables("GetClassAssignment").Rows.Count <= DG_Assignments.PageSize Then
                e.Item.Visible = False
            End If
        End If
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub

    Private Sub DG_Assignments_PageIndexChanged(ByVal source As Object, _
        ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DG_Assignments.PageIndexChanged

        ' The new page index must be set before rebinding for the grid to show that page.
        DG_Assignments.CurrentPageIndex = e.NewPageIndex

        ' The dataset is created anew in InitializeComponent on each request, so it is refilled
        ' here and the Fill adds no duplicate rows.
        daClassAssignments.SelectCommand.Parameters("@ClassID").Value = CInt(Session("ClassPageID"))
        daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
        daClassAssignments.Fill(DsClassAssignments1)

        ' Builds the sort from ViewState, so AsignTitle plus " DESC " gives "AsignTitle DESC ".
        ' Before any sort, both values are empty and the view is unsorted.
        DG_Assignments.DataSource = New DataView(DsClassAssignments1.Tables("GetClassAssignment"), "", CStr(Me.ViewState("SortBy")) & CStr(Me.ViewState("Direction")), DataViewRowState.CurrentRows)
        DG_Assignments.DataBind()
    End Sub

    Private Sub DG_Assignments_SortCommand(ByVal source As Object, _
       ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DG_Assignments.SortCommand


        daClassAssignments.SelectCommand.Parameters("@ClassID").Value = CInt(Session("ClassPageID"))
        daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
        daClassAssignments.Fill(DsClassAssignments1)

        Me.ViewState("SortBy") = e.SortExpression


        ' Direction alternates independently of the column: empty gives ASC, ASC gives DESC, and
        ' DESC gives ASC. Clicking a second column after an ascending sort therefore sorts it
        ' descending.
        If CStr(Me.ViewState("Direction")) = "" Then
            Me.ViewState("Direction") = " ASC "
        ElseIf CStr(Me.ViewState("Direction")).Trim = "ASC" Then
            Me.ViewState("Direction") = " DESC "
        Else
            Me.ViewState("Direction") = " ASC "
        End If


        DG_Assignments.DataSource = New DataView(DsClassAssignments1.Tables("GetClassAssignment"), "", e.SortExpression & CStr(Me.ViewState("Direction")), DataViewRowState.CurrentRows)
        DG_Assignments.DataBind()
    End Sub

    Private Sub DG_Assignments_ItemCommand(ByVal source As Object, _
       ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Assignments.ItemCommand

        If e.CommandName = "DeleteAllSelected" Then
            ' Only the rows of the current page are visited, so boxes checked on other pages are
            ' not seen.
            For Each itm As System.Web.UI.WebControls.DataGridItem In DG_Assignments.Items
                If itm.ItemType = ListItemType.Item Or itm.ItemType = ListItemType.AlternatingItem Then
                    ' Expects a CheckBox at control index 1 of the first cell, with the assignment
                    ' ID in its ToolTip; CInt throws if that ToolTip is not numeric.
                    Dim ccc As System.Web.UI.WebControls.CheckBox = CType(CType(itm, System.Web.UI.WebControls.TableRow).Cells(0).Controls(1), System.Web.UI.WebControls.CheckBox)
                    If ccc.Checked Then
                        'delete that one
                        Dim CM As New System.Data.SqlClient.SqlCommand
                        With CM
                            ' The attachment name is read before the row is deleted, because it
                            ' cannot be looked up afterwards.
                            .CommandText = "Select Attachment from as_ClassAssignments where AsignID=" & CInt(ccc.ToolTip)
                            .CommandType = CommandType.Text
                            .Connection = SqlConn
                            If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                            Dim fname As Object = .ExecuteScalar
                            If Not IsDBNull(fname) Then
                                If fname.ToString.Trim.Length > 0 Then
                                    Try
                                        ' Errors while deleting the file are swallowed, so the
                                        ' database row is still deleted.
                                        IO.File.Delete(Server.MapPath("..") & "\contents\Assignments\" & fname.ToString)
                                    Catch ex As Exception

                                    End Try

                                End If
                            End If
                            ' Reuses the same command and open connection with new text for the
                            ' row deletion.
                            .CommandText = "Delete from as_ClassAssignments where AsignID=" & CInt(ccc.ToolTip)
                            .ExecuteNonQuery()
                        End With
                    End If
                End If
            Next

            daClassAssignments.SelectCommand.Parameters("@ClassID").Value = CInt(Session("ClassPageID"))
            daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
            daClassAssignments.Fill(DsClassAssignments1)
            ' Pulls the page index back when deletions empty the current page. With PageSize 10 on
            ' index 2 and 20 rows left, 20 >= 20, so the index becomes (20-1)\10 = 1. With 0 rows
            ' left, (0-1)\10 truncates to 0. Without this, the grid rejects a page index past its
            ' last page.
            If DG_Assignments.CurrentPageIndex > 0 AndAlso DG_Assignments.CurrentPageIndex * DG_Assignments.PageSize >= DsClassAssignments1.Tables("GetClassAssignment").Rows.Count Then
                DG_Assignments.CurrentPageIndex = Math.Max(0, (DsClassAssignments1.Tables("GetClassAssignment").Rows.Count - 1) \ DG_Assignments.PageSize)
            End If
            ' Rebinds with the stored sort so the order survives the deletion.
            DG_Assignments.DataSource = New DataView(DsClassAssignments1.Tables("GetClassAssignment"), "", CStr(Me.ViewState("SortBy")) & CStr(Me.ViewState("Direction")), DataViewRowState.CurrentRows)
            DG_Assignments.DataBind()
        Else

        End If
        ' Closes the connection that the delete loop opened.
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub

    Private Sub DG_Assignments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles DG_Assignments.SelectedIndexChanged


    End Sub

    Private Sub lnkBack2eClass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkBack2eClass.Click
        ' Returns to the class page held in session, or to default.aspx once the session has expired.
        If Session("ClassPageID") Is Nothing Then
            Response.Redirect("default.aspx", True)
        End If
        Response.Redirect("MgrContent.aspx?Level=2&ID=" & Session("ClassPageID").ToString)

    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        ' Closes SqlConn if any handler left it open at the end of the request.
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub
End Class
