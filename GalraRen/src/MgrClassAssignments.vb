' Admin page that lists one class's assignments in a paged, sortable DataGrid and lets the user
' delete checked assignments along with their attachment files. Each handler refills
' DsClassAssignments1 through daClassAssignments, which calls the GetClassAssignment stored
' procedure with the session's ClassPageID and an @AID of 0. It then rebinds the grid through a
' DataView over that table. The sort column and direction are kept across postbacks in ViewState,
' and paging and deletion reuse them so the order stays the same. SqlConn is shared by the adapter
' and the delete commands, gets its connection string from the sConnection app setting, and is
' closed after item commands and on unload.
Imports System.Data.SqlClient
Imports System.configuration
Imports System.IO


Public Class MgrClassAssignments
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daClassAssignments = New System.Data.SqlClient.SqlDataAdapter()
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.SqlConn = New System.Data.SqlClient.SqlConnection()
        Me.DsClassAssignments1 = New GalraRen.dsClassAssignments()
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
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Galraren;integrated security=SSPI;persis" & _
        "t security info=False;workstation id=devbox.example;packet size=4096"
        '
        'DsClassAssignments1
        '
        Me.DsClassAssignments1.DataSetName = "dsClassAssignments"
        Me.DsClassAssignments1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsClassAssignments1.Namespace = "http://www.tempuri.org/dsClassAssignments.xsd"
        CType(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents daClassAssignments As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents DG_Assignments As System.Web.UI.WebControls.DataGrid
    Protected WithEvents DsClassAssignments1 As dsClassAssignments

#Region " Page Events "

    ''' <summary>
    ''' InitializeComponent must run first so that SqlConn exists before its designer connection
    ''' string is replaced by the sConnection app setting.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        If (SqlConn.State = ConnectionState.Closed) Then
            SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A new session has no ClassPageID yet, so the user is sent to login, and passing True
        ' ends the response before the Session lookup below can run.
        If Session.IsNewSession Then
            Response.Redirect("../admins/Login.aspx", True)
        End If
        If (SqlConn.State = ConnectionState.Closed) Then
            SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
        End If

        ' The grid is filled only on the first request; on postbacks the event handlers below
        ' refill and rebind it as they need.
        If Me.Page.IsPostBack = False Then


            ' The procedure is given the session's class ID and an @AID of 0, and the grid shows
            ' whatever rows it returns for that class.
            daClassAssignments.SelectCommand.Parameters("@ClassID").Value = Session("ClassPageID").ToString
            daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
            daClassAssignments.Fill(Me.DsClassAssignments1)


            DG_Assignments.DataSource = New DataView(Me.DsClassAssignments1.Tables("GetClassAssignment"))
            DG_Assignments.DataBind()
        End If


    End Sub
#End Region

    ''' <summary>
    ''' The footer button is rebuilt on every request, including postbacks, so its click can raise
    ''' ItemCommand.
    ''' </summary>
    Private Sub DG_Assignments_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_Assignments.ItemCreated

        ' этот метод добавляет кнопку "Удаление выделенных" в 1-ом TableCell 
        If e.Item.ItemType = ListItemType.Footer Then

            Dim bE As New Button
            With bE
                .ID = "DeleteSelected"
                ' Returning the confirm result cancels the postback when the user chooses Cancel.
                .Attributes.Add("onclick", "return confirm('Are you sure ?');")
                ' ItemCommand checks for this CommandName to run the bulk delete.
                .CommandName = "DeleteAllSelected"
                .Text = "Delete Selected"
                .Font.Name = "Verdana"
                .ToolTip = "Click this to delete all selected assignments"
            End With

            ' The grid needs at least two columns for the button to go into Cells(1).
            CType(e.Item.Cells(1), TableCell).Controls.Add(bE)
        End If

        ' The pager row is hidden when every row fits on one page. With PageSize 10, 10 rows hide
        ' it and 11 rows show it.
        If e.Item.ItemType = ListItemType.Pager Then

            If Not IsNothing(Me.DsClassAssignments1) AndAlso _
               (Me.DsClassAssignments1.Tables("GetClassAssignment").Rows.Count <= DG_Assignments.PageSize) Then
                e.Item.Visible = False
            End If
        End If
       
    End Sub

    Private Sub DG_Assignments_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DG_Assignments.PageIndexChanged

        ' The new page index is set before DataBind so that the requested page is the one
        ' rendered.
        DG_Assignments.CurrentPageIndex = e.NewPageIndex

        daClassAssignments.SelectCommand.Parameters("@ClassID").Value = Session("ClassPageID").ToString
        daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
        daClassAssignments.Fill(Me.DsClassAssignments1)

        ' The sort string joins the two ViewState values, e.g. "AsignTitle" & " DESC ". When
        ' nothing has been sorted yet, both are empty and the view keeps the procedure's row
        ' order.
        DG_Assignments.DataSource = New DataView(Me.DsClassAssignments1.Tables("GetClassAssignment"), "", CStr(Me.ViewState("SortBy")) & CStr(Me.ViewState("Direction")), DataViewRowState.CurrentRows)
        DG_Assignments.DataBind()
    End Sub

    Private Sub DG_Assignments_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DG_Assignments.SortCommand

        daClassAssignments.SelectCommand.Parameters("@ClassID").Value = Session("ClassPageID").ToString
        daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
        daClassAssignments.Fill(Me.DsClassAssignments1)


        Me.ViewState("SortBy") = e.SortExpression


        ' эта блок добавляет к byViewSatate("Direction") значение ("Asc" или "Desc" )
        If CStr(Me.ViewState("Direction")) = "" Then
            Me.ViewState("Direction") = " ASC "
        ElseIf CStr(Me.ViewState("Direction")).Trim = "ASC" Then
            Me.ViewState("Direction") = " DESC "
        Else
            Me.ViewState("Direction") = " ASC "
        End If


        DG_Assignments.DataSource = New DataView(Me.DsClassAssignments1.Tables("GetClassAssignment"), "", e.SortExpression & CStr(Me.ViewState("Direction")), DataViewRowState.CurrentRows)
        DG_Assignments.DataBind()
    End Sub

    Private Sub DG_Assignments_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Assignments.ItemCommand


        If e.CommandName = "DeleteAllSelected" Then
            ' Only Item and AlternatingItem rows carry a checkbox, so header, footer and pager
            ' rows are skipped.
            For Each i As DataGridItem In DG_Assignments.Items

                If i.ItemType = ListItemType.Item Or i.ItemType = ListItemType.AlternatingItem Then
                    ' The checkbox is taken as the second control of the row's first cell, and its
                    ' ToolTip holds the assignment's AsignID.
                    Dim ck As CheckBox = CType(CType(i, TableRow).Cells(0).Controls(1), CheckBox)

                    ' The attachment name is read before the row is deleted, because it cannot be
                    ' looked up afterwards.
                    If ck.Checked Then
                        '"bug in SqlDataAdapter"
                        Dim cmd As New SqlCommand
                        With cmd
                            .CommandText = "Select Attachment from as_ClassAssignments where AsignID=@AsignID"
                            .Parameters.Add("@AsignID", SqlDbType.Int).Value = CInt(ck.ToolTip)
                            .CommandType = CommandType.Text
                            .Connection = SqlConn
                            If (SqlConn.State = ConnectionState.Closed) Then : SqlConn.Open() : End If
                            Dim resultobj As Object
                            resultobj = .ExecuteScalar

                            ' A null or blank attachment skips the file step, and a failed file
                            ' delete is ignored, so the database row is still removed.
                            If Not IsDBNull(resultobj) Then
                                If resultobj.ToString.Trim.Length > 0 Then
                                    Try
                                        File.Delete(Server.MapPath("..") & "\contents\Assignments\" & resultobj.ToString)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If


                            ' The same command and its @AsignID parameter are reused, so only the
                            ' SQL text changes.
                            .CommandText = "Delete from as_ClassAssignments where AsignID=@AsignID"
                            .ExecuteNonQuery()
                        End With


                    End If
                End If
            Next

            daClassAssignments.SelectCommand.Parameters("@ClassID").Value = Session("ClassPageID").ToString
            daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
            daClassAssignments.Fill(Me.DsClassAssignments1)
            ' Deleting rows can leave the current page past the end. With PageSize 10 and page
            ' index 2, 18 remaining rows give 20 >= 18, so the index becomes (18-1)\10 = 1.
            If DG_Assignments.CurrentPageIndex > 0 AndAlso DG_Assignments.CurrentPageIndex * DG_Assignments.PageSize >= Me.DsClassAssignments1.Tables("GetClassAssignment").Rows.Count Then
                DG_Assignments.CurrentPageIndex = Math.Max(0, (Me.DsClassAssignments1.Tables("GetClassAssignment").Rows.Count - 1) \ DG_Assignments.PageSize)
            End If

            DG_Assignments.DataSource = New DataView(Me.DsClassAssignments1.Tables("GetClassAssignment"), "", CStr(Me.ViewState("SortBy")) & CStr(Me.ViewState("Direction")), DataViewRowState.CurrentRows)
            DG_Assignments.DataBind()
        Else

        End If
        ' This closes the connection that the delete loop opened.
        If SqlConn.State = ConnectionState.Open Then : SqlConn.Close() : End If

    End Sub

    ''' <summary>
    ''' This closes any connection a handler left open.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If SqlConn.State = ConnectionState.Open Then : SqlConn.Close() : End If

    End Sub



End Class
