' Lists the child pages of the page whose ID comes in the request, in a paged, sortable DataGrid,
' and lets the user insert, edit, delete, bulk-delete and reorder them in the as_Pages table.
' Page_Load keeps the parent ID in ViewState("PageID"). It fills DsViewChildPagesS2 on every
' request for the reorder helpers, and fills and binds DsViewChildPagesS1 only on the first
' request. Each grid handler then refills DsViewChildPagesS1 through the GetChildPages procedure
' and rebinds through a DataView sorted by ViewState("SortBy") plus ViewState("Direction"). All
' SQL shares SqlConn, which each step opens if closed and closes when done.
Imports System.Web.UI

Imports System.Web.UI.WebControls


''' <summary>
''' Instance fields of this page live for one request only. The parent ID, sort column and sort
''' direction survive postbacks because they are kept in ViewState, not in fields.
''' </summary>
Public Class MgrLinks1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the script text that DG_Links_ItemDataBound builds for the row being edited. It is
    ''' rebuilt each time that row is bound.
    ''' </summary>
    Dim resetBtnScriptCb As String
    ''' <summary>
    ''' Holds the script text that DG_Links_ItemDataBound builds for the footer (insert) row.
    ''' </summary>
    Dim resetBtnScriptCb1 As String
    ''' <summary>
    ''' Parsed from Request("ID") on every load. CInt throws if the value is not numeric, so the
    ''' page needs a numeric ID in the request.
    ''' </summary>
    Dim PageID As Integer
    ''' <summary>
    ''' Points at the first table of DsViewChildPagesS2, filled in Page_Load before any event
    ''' handler runs. UpdateUpColumnOrder and UpdateDownColumnOrder therefore walk the rows as the
    ''' database held them at the start of the postback, in the order GetChildPages returns them.
    ''' </summary>
    Dim PageDT As DataTable

#Region " Web Form Designer Generated Code "


    Protected WithEvents DA_ChildLinks As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents DsViewChildPages1 As GalraRen.dsViewChildPages
    Protected WithEvents cmdGetChildPages As System.Data.SqlClient.SqlCommand
    Protected WithEvents DG_Links As System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlError As System.Web.UI.WebControls.Panel
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents delselected As System.Web.UI.WebControls.Button
    Protected WithEvents A1 As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' The grid's data source: filled and bound on the first request, and refilled by each grid
    ''' handler before rebinding.
    ''' </summary>
    Protected WithEvents DsViewChildPagesS1 As GalraRen.dsViewChildPagesS
    ''' <summary>
    ''' Filled in Page_Load on every request only to supply PageDT. It is never bound to the grid.
    ''' </summary>
    Protected WithEvents DsViewChildPagesS2 As GalraRen.dsViewChildPagesS

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.DA_ChildLinks = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdGetChildPages = New System.Data.SqlClient.SqlCommand
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.DsViewChildPages1 = New GalraRen.dsViewChildPages
        Me.DsViewChildPagesS1 = New GalraRen.dsViewChildPagesS
        Me.DsViewChildPagesS2 = New GalraRen.dsViewChildPagesS
        CType(Me.DsViewChildPages1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsViewChildPagesS1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsViewChildPagesS2, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'DA_ChildLinks
        '
        Me.DA_ChildLinks.MissingSchemaAction = System.Data.MissingSchemaAction.Error
        Me.DA_ChildLinks.SelectCommand = Me.cmdGetChildPages
        Me.DA_ChildLinks.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetChildPages", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID"), New System.Data.Common.DataColumnMapping("RightPicDesc", "RightPicDesc"), New System.Data.Common.DataColumnMapping("PageType", "PageType"), New System.Data.Common.DataColumnMapping("CanDelete", "CanDelete")})})
        '
        'cmdGetChildPages
        '
        Me.cmdGetChildPages.CommandText = "[GetChildPages]"
        Me.cmdGetChildPages.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetChildPages.Connection = Me.SqlConn
        Me.cmdGetChildPages.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetChildPages.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Online_galraren;persist security info=Fals" & _
        "e;user id=sa;workstation id=GALAXY;packet size=4096"
        '
        'DsViewChildPages1
        '
        Me.DsViewChildPages1.DataSetName = "dsViewChildPages"
        Me.DsViewChildPages1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'DsViewChildPagesS1
        '
        Me.DsViewChildPagesS1.DataSetName = "dsViewChildPagesS"
        Me.DsViewChildPagesS1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'DsViewChildPagesS2
        '
        Me.DsViewChildPagesS2.DataSetName = "dsViewChildPagesS"
        Me.DsViewChildPagesS2.Locale = New System.Globalization.CultureInfo("en-US")
        CType(Me.DsViewChildPages1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsViewChildPagesS1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsViewChildPagesS2, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    ''' <summary>
    ''' Runs before Page_Load, so by the time any handler runs, the designer connection string has
    ''' already been replaced by the "sConnection" app setting.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' The string is only changed while the connection is closed, since ADO.NET rejects a
        ' ConnectionString change on an open connection.
        If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Repeats the Page_Init assignment under the same closed-state guard, so it is harmless
        ' when the connection string is already set.
        If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")

        ' Request("ID").ToString throws when the request carries no ID, so this page cannot load
        ' without one.
        Dim Key1 As String = Request("ID").ToString

        PageID = CInt(Request("ID"))

        ' Stored as a string so the grid handlers can read the parent ID on postbacks. Every
        ' @PageID assignment below converts it back to the Int parameter.
        Me.ViewState("PageID") = Request("ID").ToString

        Dim Key2 = Request("ID").ToString

        ' The typed Int parameter accepts the string value and converts it when the command runs.
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        Dim Key4 = Request("ID").ToString

        ' Filled on postbacks as well, before the click handlers, so the Up and Down helpers see
        ' current ColumnOrder values.
        DA_ChildLinks.Fill(DsViewChildPagesS2)
        PageDT = DsViewChildPagesS2.Tables(0)
        ' On postbacks the grid rebuilds its items from its own ViewState. Each handler below
        ' fills DsViewChildPagesS1 itself, because this dataset is new and empty at the start of
        ' every request.
        If Not (Me.Page.IsPostBack) Then

            ' A separate Fill call for display, so the grid's table and PageDT are distinct
            ' in-memory tables.
            DA_ChildLinks.Fill(DsViewChildPagesS1)
            Me.DG_Links.DataSource = DsViewChildPagesS1.Tables(0)
            ' Runs after the fill, so any ColumnOrder numbers it writes reach the database but not
            ' the table bound on the next line. The grid shows the old values until the next load.
            SetDefaultColumnOrder(DsViewChildPagesS1.Tables(0))

            Me.DG_Links.DataBind()
        End If
    End Sub

    '------------------------------------------------------------------
    Private Sub SetDefaultColumnOrder(ByVal Dt As DataTable)

        ' Renumbers only when the first row's ColumnOrder is 0. New rows are inserted with 0,
        ' which is what triggers this. Rows get 1, 2, 3 and so on in table order. For example,
        ' rows with IDs 7, 4 and 9 are written ColumnOrder 1, 2 and 3.
        If Not (Dt Is Nothing) AndAlso Dt.Rows.Count > 0 AndAlso (Dt.Rows(0).Item("ColumnOrder") Is Nothing Or Dt.Rows(0).Item("ColumnOrder") = 0) Then

            Dim srcRow As DataRow
            Dim srcCommand As SqlClient.SqlCommand
            Dim strsql As String
            Dim myEx As Exception

            '--- Changing the Order of the Table
            Dim Seq = 1
            ' Each row gets its own UPDATE and its own open/close of SqlConn, so a failure on one
            ' row does not stop the others.
            For Each srcRow In Dt.Rows
                Try
                    srcCommand = New SqlClient.SqlCommand
                    strsql = ""

                    ' Both values are integers (Seq and the row's ID through CInt), so the
                    ' statement text contains only digits where it concatenates them.
                    strsql = "update as_Pages set ColumnOrder=" & Seq & " where ID = " & CInt(srcRow.Item("ID"))

                    If strsql <> "" Then
                        If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                        With srcCommand
                            .CommandText = strsql
                            .CommandType = CommandType.Text
                            If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                            .Connection = Me.SqlConn
                            .ExecuteNonQuery()
                        End With
                        If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()
                    End If

                Catch myEx

                    ' A failed update is swallowed after closing the connection. That row keeps
                    ' its old ColumnOrder and the loop moves on.
                    If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()

                End Try
                ' Seq advances even after a failure, so each row's number stays tied to its
                ' position. The third row gets 3 even if the second row failed.
                Seq = Seq + 1

            Next

        End If
    End Sub
    ''' <summary>
    ''' Moves the row with the given ID one place up by swapping its ColumnOrder with the row before
    ''' it in PageDT. The loop keeps a one-row lag: Order1 and prvID end up holding the previous
    ''' row's order and ID, while PrevOrder and ID1 hold the target row's.
    ''' </summary>
    Private Sub UpdateUpColumnOrder(ByVal id As Integer)
        ' Requires PageDT, which Page_Load fills on every request before the command handler calls
        ' this method.
        If Not (PageDT Is Nothing) And PageDT.Rows.Count > 0 Then

            Dim srcRow As DataRow
            Dim srcCommand As SqlClient.SqlCommand
            Dim strsql As String
            Dim myEx As Exception
            Dim prvID As Integer
            Dim Order1 As Integer = 1
            Dim PrevOrder As Integer = 1
            Dim ID1 As Integer = 1
            '--- Changing the Order of the Table
            For Each srcRow In PageDT.Rows
                ' Order1 must take PrevOrder before PrevOrder is overwritten on the next line.
                ' That is what leaves Order1 holding the preceding row's order.
                Order1 = PrevOrder
                PrevOrder = CInt(srcRow.Item("ColumnOrder"))
                prvID = ID1
                ID1 = CInt(srcRow.Item("ID"))
                ' Trace for rows (ID 5, order 1), (ID 8, order 2), (ID 3, order 3) with id 8.
                ' After the second pass: Order1 = 1, PrevOrder = 2, prvID = 5, ID1 = 8, and the
                ' loop exits.
                If ID1 = id Then
                    Exit For
                End If
            Next
            If prvID <> ID1 Then
                Try
                    srcCommand = New SqlClient.SqlCommand
                    strsql = ""
                    ' Both updates go in one batch. In the example, ID 8 gets order 1 and ID 5
                    ' gets order 2, which swaps the two rows.
                    strsql = "update as_Pages set ColumnOrder=" & Order1 & " where ID = " & ID1 & "; update as_Pages set ColumnOrder=" & PrevOrder & " where ID = " & prvID

                    If strsql <> "" Then
                        If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                        With srcCommand
                            .CommandText = strsql
                            .CommandType = CommandType.Text
                            If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                            .Connection = Me.SqlConn
                            .ExecuteNonQuery()
                        End With
                        If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()
                    End If

                Catch myEx

                    ' Any error is swallowed after closing the connection. The caller then
                    ' redirects, so the user just sees the list unchanged.
                    If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()

                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves the row with the given ID one place down by swapping its ColumnOrder with the next
    ''' row's. Here prvID holds a ColumnOrder value, not an ID. The loop stops on the row after the
    ''' target.
    ''' </summary>
    Private Sub UpdateDownColumnOrder(ByVal id As Integer)
        If Not (PageDT Is Nothing) And PageDT.Rows.Count > 0 Then

            Dim srcRow As DataRow
            Dim srcCommand As SqlClient.SqlCommand
            Dim strsql As String
            Dim myEx As Exception
            Dim prvID As Integer
            Dim Order1 As Integer = 1
            Dim ID1 As Integer
            Dim PrevID As Integer = 1
            '--- Changing the Order of the Table

            For Each srcRow In PageDT.Rows
                ' Each pass shifts the last row's order into prvID and its ID into ID1 before
                ' reading the current row. When ID1 equals id, the current row is the one just
                ' below the target.
                prvID = Order1
                Order1 = CInt(srcRow.Item("ColumnOrder"))
                ID1 = PrevID
                PrevID = CInt(srcRow.Item("ID"))
                ' Trace for rows (5,1), (8,2), (3,3) with id 8. On the third pass prvID = 2,
                ' Order1 = 3, ID1 = 8 and PrevID = 3, so the update writes order 3 to ID 8 and
                ' order 2 to ID 3.
                If ID1 = id Then
                    Exit For
                End If
            Next
            ' When the target is the last row, the loop runs out and PrevID ends as the target's
            ' own ID, so no update runs.
            If PrevID <> id Then
                Try
                    srcCommand = New SqlClient.SqlCommand
                    strsql = ""
                    strsql = "update as_Pages set ColumnOrder=" & Order1 & " where ID = " & ID1 & "; update as_Pages set ColumnOrder=" & prvID & " where ID = " & PrevID

                    If strsql <> "" Then
                        If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                        With srcCommand
                            .CommandText = strsql
                            .CommandType = CommandType.Text
                            If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                            .Connection = Me.SqlConn
                            .ExecuteNonQuery()
                        End With
                        If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()
                    End If

                Catch myEx

                    If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()

                End Try
            End If
        End If
    End Sub

    Private Sub DG_Links_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_Links.ItemCreated

        If (e.Item.ItemType = ListItemType.Pager) Then

            ' The pager is hidden only when the loaded rows fit on one page. With PageSize 10,
            ' 10 rows hide it and 11 rows keep it. The count is of DsViewChildPagesS1 as it stands
            ' when the item is created.
            If Me.DsViewChildPagesS1.Tables(0).Rows.Count <= Me.DG_Links.PageSize Then

                e.Item.Visible = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Dispatches on the trimmed CommandName of buttons inside the grid. The Up and Down branches
    ''' redirect, so the close at the end only runs for the other branches.
    ''' </summary>
    Private Sub DG_Links_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Links.ItemCommand

        Dim myCommand As String = e.CommandName.Trim

        If (myCommand = "Insert") Then

            ' Raised by the insert button in the footer row, whose controls InserNewRow reads.
            Call InserNewRow(source, e)

        ElseIf (myCommand = "Delete") Then

            ' DataGrid also raises its own DeleteCommand event for "Delete", but the deletion is
            ' handled here.
            Call DeleteRow(source, e)

        ElseIf (myCommand = "MoveUp") Then

            ' Looks up the first sibling ID below the row's ID under the same parent. The result
            ' goes only into a local, and the branch does not rebind the grid.
            Dim srcCommand As New SqlClient.SqlCommand
            With srcCommand
                .CommandText = "SELECT TOP 1 ID FROM(as_Pages) WHERE (ID<@ID) AND (ParentID=@ParentID)"
                .Parameters.AddWithValue("@ID", e.CommandArgument.ToString)
                .Parameters.AddWithValue("@ParentID", Me.ViewState("PageID").ToString())
                .CommandType = CommandType.Text
                .Connection = Me.SqlConn
                If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                Dim myOrder As Object
                myOrder = .ExecuteScalar
                If Not (IsDBNull(myOrder)) Then
                    Dim prevOrder As Integer = CInt(myOrder.ToString)
                    .CommandText = "SELECT TOP 1 ID FROM(as_Pages) WHERE (ID<@ID) AND (ParentID=@ParentID)"
                End If
            End With
            Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
            Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)

            '--- Create a DataView to Sort the Data
            Dim myDV As New DataView(Me.DsViewChildPagesS1.Tables(0), "", Me.ViewState("SortBy") & Me.ViewState("Direction"), DataViewRowState.CurrentRows)

        ElseIf (myCommand = "MoveDown") Then

            Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
            Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)

            '--- Create a DataView to Sort the Data
            Dim myDV As New DataView(Me.DsViewChildPagesS1.Tables(0), "", Me.ViewState("SortBy") & Me.ViewState("Direction"), DataViewRowState.CurrentRows)

        ElseIf (myCommand = "Up") Then
            ' CommandArgument carries the row ID and is converted implicitly to Integer. The
            ' redirect to the same URL, ID included, reloads the page so the grid is rebuilt in
            ' the new order.
            UpdateUpColumnOrder(e.CommandArgument)
            Response.Redirect(Request.Url.AbsoluteUri)
        ElseIf (myCommand = "Down") Then
            ' Same pattern as Up: swap the ColumnOrder values in the database, then reload the
            ' whole page.
            UpdateDownColumnOrder(e.CommandArgument)
            Response.Redirect(Request.Url.AbsoluteUri)
        End If
        ' Closes the connection that the MoveUp branch may have opened.
        If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()

    End Sub

    ''' <summary>
    ''' The new index must be set before DataBind so the grid renders that page.
    ''' </summary>
    Private Sub DG_Links_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DG_Links.PageIndexChanged

        Me.DG_Links.CurrentPageIndex = e.NewPageIndex
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        ' This dataset starts empty on each postback, so this Fill loads exactly one copy of the
        ' rows.
        Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)

        '--- Set the Datasource of the DataView to DataSet, as it's not Automatically set (that I know of)
        Me.DG_Links.DataSource = New DataView(Me.DsViewChildPagesS1.Tables(0), "", Me.ViewState("SortBy") & Me.ViewState("Direction"), DataViewRowState.CurrentRows)
        ' The sort string is SortBy followed by Direction, for example "PageName" + " ASC ".
        ' Before any sort both are empty, the DataView has no sort, and rows keep the procedure's
        ' order.
        Me.DG_Links.DataBind()

    End Sub

    ''' <summary>
    ''' Rebinds sorted by the clicked column. The direction toggles on every click, whichever column
    ''' is clicked.
    ''' </summary>
    Private Sub DG_Links_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DG_Links.SortCommand

        ' Leaves edit mode, since sorting changes which row sits at each item index.
        Me.DG_Links.EditItemIndex = -1
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)
        '--- Set the Value of the Sort Key in the ViewState, and the direction for sorting
        Me.ViewState("SortBy") = e.SortExpression

        ' An unset ViewState entry is Nothing, and VB treats Nothing = "" as True, so the first
        ' click sorts ascending. The direction is shared by all columns: after "Name ASC",
        ' clicking another column gives DESC.
        If (Me.ViewState("Direction") = "") Then
            Me.ViewState("Direction") = " ASC "
        ElseIf CStr(Me.ViewState("Direction")).Trim = "ASC" Then
            Me.ViewState("Direction") = " DESC "
        Else
            Me.ViewState("Direction") = " ASC "
        End If

        Me.DG_Links.DataSource = New DataView(Me.DsViewChildPagesS1.Tables(0), "", e.SortExpression & _
                                Me.ViewState("Direction"), DataViewRowState.CurrentRows)

        Me.DG_Links.DataBind()

    End Sub
    ''' <summary>
    ''' Deletes every checked row on the current grid page that has no child pages. Rows that have
    ''' children are left, and an error panel is shown.
    ''' </summary>
    Private Sub delselected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delselected.Click
        Dim MyDataGridItem As DataGridItem
        Dim chk As CheckBox
        For Each MyDataGridItem In DG_Links.Items
            ' Only data rows hold the checkbox. Header, footer and pager items are skipped.
            If MyDataGridItem.ItemType = ListItemType.Item Or MyDataGridItem.ItemType = ListItemType.AlternatingItem Then
                ' The checkbox is the second control in the first cell. Its ToolTip carries the
                ' row's ID, which the queries below use.
                chk = MyDataGridItem.Cells(0).Controls(1)
                If chk.Checked Then

                    Dim srcCommand As New SqlClient.SqlCommand
                    With srcCommand
                        .Connection = Me.SqlConn
                        .CommandType = CommandType.Text
                        .Connection = Me.SqlConn
                        If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                        .CommandText = "Select count(*) from as_Pages where ParentID=" & CInt(chk.ToolTip.ToString)
                        Dim countChilds As Object
                        Try
                            countChilds = .ExecuteScalar
                            ' Any child row under the checked ID blocks its deletion. The message
                            ' is set once no matter how many rows are blocked.
                            If Not (IsDBNull(countChilds)) And (CInt(countChilds.ToString) > 0) Then
                                pnlError.Visible = True
                                lblError.Text = "Some of the pages cannot be deleted, as they have one or more child page records!"
                            Else
                                .CommandText = "Delete from as_Pages where ID=" & CInt(chk.ToolTip.ToString)
                                .ExecuteNonQuery()
                            End If
                        Catch ex As Exception
                            ' Errors on one row are swallowed and the loop moves to the next
                            ' checked row.
                            Dim str As String = ""
                        End Try

                    End With

                End If
            End If
        Next
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)
        ' Pulls the page index back when deletions leave the current page empty. With PageSize 10,
        ' on page index 2 with 19 rows left, 2 × 10 = 20 ≥ 19, so the index becomes (19 − 1) \ 10
        ' = 1.
        If Me.DG_Links.CurrentPageIndex > 0 AndAlso Me.DG_Links.CurrentPageIndex * Me.DG_Links.PageSize >= Me.DsViewChildPagesS1.Tables(0).Rows.Count Then
            Me.DG_Links.CurrentPageIndex = Math.Max(0, (Me.DsViewChildPagesS1.Tables(0).Rows.Count - 1) \ Me.DG_Links.PageSize)
        End If

        '--- Set the Datasource of the DataView to DataSet, as it's not Automatically set (that I know of)
        Me.DG_Links.DataSource = New DataView(Me.DsViewChildPagesS1.Tables(0), "", Me.ViewState("SortBy") & _
                        Me.ViewState("Direction"), DataViewRowState.CurrentRows)
        ' Rebinds from the refilled table so deleted rows disappear and the pager reflects the new
        ' count.
        Me.DG_Links.DataBind()
        If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()

    End Sub
    Private Sub DG_Links_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Links.EditCommand

        ' ItemIndex is the row's position on the current grid page, which is what EditItemIndex
        ' expects.
        Me.DG_Links.EditItemIndex = e.Item.ItemIndex
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)

        '--- Set the Datasource of the DataView to DataSet, as it's not Automatically set (that I know of)
        Me.DG_Links.DataSource = New DataView(Me.DsViewChildPagesS1.Tables(0), "", Me.ViewState("SortBy") & _
                                    Me.ViewState("Direction"), DataViewRowState.CurrentRows)
        Me.DG_Links.DataBind()
        ' Hides the insert footer while a row is being edited. CancelCommand and UpdateCommand
        ' turn it back on.
        Me.DG_Links.ShowFooter = False

    End Sub

    Private Sub DG_Links_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Links.CancelCommand

        ' Setting -1 leaves edit mode. The rebind then renders the row read-only again.
        Me.DG_Links.EditItemIndex = -1
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)

        '--- Set the Datasource of the DataView to DataSet, as it's not Automatically set (that I know of)
        Me.DG_Links.DataSource = New DataView(Me.DsViewChildPagesS1.Tables(0), "", Me.ViewState("SortBy") & _
                                Me.ViewState("Direction"), DataViewRowState.CurrentRows)
        Me.DG_Links.DataBind()
        Me.DG_Links.ShowFooter = True

    End Sub

    ''' <summary>
    ''' Saves the edited row's name, URL, link type and two flags, then leaves edit mode and
    ''' rebinds.
    ''' </summary>
    Private Sub DG_Links_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Links.UpdateCommand
        Dim srcCommand As New SqlClient.SqlCommand
        With srcCommand
            .Connection = Me.SqlConn
            .CommandType = CommandType.Text
            .Connection = Me.SqlConn
            If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()

            Dim newWindow As Integer = 0
            ' Each checkbox becomes 0 or 1, written as quoted text into the samewindow and
            ' menuItem columns.
            If CType(e.Item.Cells(1).FindControl("chkNewWindow"), CheckBox).Checked Then newWindow = 1
            Dim NewMenu As Integer = 0
            If CType(e.Item.Cells(1).FindControl("chkNewMenu"), CheckBox).Checked Then NewMenu = 1
            Dim newType As String = CType(e.Item.Cells(1).FindControl("txtEditURL"), TextBox).Text()
            newType = newType.ToLower
            newType = newType.Replace("http://", "")
            If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
            ' The row ID comes from DataKeys at this item's index on the current page, so it must
            ' be read before the grid is rebound.
            .CommandText = "update as_pages set pagename=@pagename, url=@url, external_link =@external_link" _
                            & ", samewindow ='" & newWindow & "', menuItem ='" & NewMenu _
                            & "' where id = " & Integer.Parse(CStr(Me.DG_Links.DataKeys.Item(e.Item.ItemIndex))) & ""
            .Parameters.AddWithValue("@pagename", CType(e.Item.Cells(1).FindControl("txtLinkName"), TextBox).Text())
            .Parameters.AddWithValue("@url", newType)
            .Parameters.AddWithValue("@external_link", CType(e.Item.Cells(1).FindControl("drpType"), DropDownList).SelectedValue())

            .ExecuteNonQuery()

        End With
        ' Clears edit mode before the rebind so the grid renders read-only.
        Me.DG_Links.EditItemIndex = -1
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)

        '--- Set the Datasource of the DataView to DataSet, as it's not Automatically set (that I know of)
        Me.DG_Links.DataSource = New DataView(Me.DsViewChildPagesS1.Tables(0), "", Me.ViewState("SortBy") & _
                        Me.ViewState("Direction"), DataViewRowState.CurrentRows)
        Me.DG_Links.DataBind()
        If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()
        Me.DG_Links.ShowFooter = True

    End Sub

    ''' <summary>
    ''' Last-chance close for any path that left SqlConn open, including handlers that return early.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload

        If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()

    End Sub

    ''' <summary>
    ''' Inserts a new child row from the footer's inputs under the parent in ViewState("PageID").
    ''' When Session("Links") is "Top", it also inserts an "Overview" row beneath the new one, then
    ''' refreshes the grid.
    ''' </summary>
    Private Sub InserNewRow(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)


        '--------------------------------------------------------------
        Dim newname As String = CType(e.Item.FindControl("txtNewLinkName"), TextBox).Text()
        Dim newurl As String = CType(e.Item.FindControl("txtNewURL"), TextBox).Text()
        Dim newWindow As Boolean = CType(e.Item.FindControl("chkWindow"), CheckBox).Checked
        Dim newMenu As Boolean = CType(e.Item.FindControl("chkMenu"), CheckBox).Checked
        Dim newType As String = CType(e.Item.FindControl("drpNewType"), DropDownList).SelectedValue

        newurl = newurl.ToLower
        newurl = newurl.Replace("http://", "")

        Dim srcCommand As New SqlClient.SqlCommand
        Dim IsClass As Boolean = False
        ' The parent ID comes from ViewState. Trim guards against stray spaces before CInt.
        Dim prntid As Integer = CInt(Me.ViewState("PageID").ToString.Trim)
        ' An External link with no URL, or with the placeholder text, inserts nothing and skips
        ' the grid refresh.
        If ((newurl = "" Or newurl = "enter url here...") And newType = "External") Then

        Else
            If (newurl = "") Then
                newurl = "-" '--> to create new record while inserting to void unique constrain vilation.
            End If
            With srcCommand
                .CommandType = CommandType.Text
                .Connection = Me.SqlConn
                Try
                    If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                    ' The new row becomes PageType 'Class' when any sibling under the same parent
                    ' already is one. A failed query leaves it 'Page'.
                    .CommandText = "select Count(*) from as_Pages where ParentID=" & prntid & " and PageType='Class'"
                    If CInt(.ExecuteScalar) > 0 Then
                        IsClass = True
                    End If
                Catch ex As Exception
                    IsClass = False
                End Try

                .CommandText = "Insert into as_Pages (PageName,Body,BodyHeading,TopPicture,RightPicture,RightPicDesc,ParentID,PageType,CanDelete,URL,samewindow,external_link,menuitem,ColumnOrder)  values(@PageName,@Body,@BodyHeading,@TopPicture,@RightPicture,@RightPicDesc,@ParentID,@PageType,@CanDelete,@url,@samewindow,@external_link,@menuitem,@colOrder)"
                .Parameters.Add("@PageName", SqlDbType.VarChar, 2048)
                .Parameters("@PageName").Value = newname
                .Parameters.Add("@Body", SqlDbType.Text)
                .Parameters("@Body").Value = ""
                .Parameters.Add("@BodyHeading", SqlDbType.VarChar, 2048)
                .Parameters("@BodyHeading").Value = ""
                .Parameters.Add("@TopPicture", SqlDbType.VarChar, 1024)
                .Parameters("@TopPicture").Value = ""
                .Parameters.Add("@RightPicture", SqlDbType.VarChar, 1024)
                .Parameters("@RightPicture").Value = ""
                .Parameters.Add("@RightPicDesc", SqlDbType.VarChar, 2048)
                .Parameters("@RightPicDesc").Value = ""
                .Parameters.Add("@ParentID", SqlDbType.Int, 4)
                .Parameters("@ParentID").Value = prntid
                .Parameters.Add("@PageType", SqlDbType.VarChar, 50)
                If (IsClass) Then
                    .Parameters("@PageType").Value = "Class"
                Else
                    .Parameters("@PageType").Value = "Page"
                End If
                .Parameters.Add("@CanDelete", SqlDbType.Bit)
                .Parameters("@CanDelete").Value = 1
                .Parameters.Add("@URL", SqlDbType.VarChar, 2048)
                .Parameters("@url").Value = newurl
                .Parameters.Add("@samewindow", SqlDbType.Bit)
                .Parameters("@samewindow").Value = newWindow
                .Parameters.Add("@external_link", SqlDbType.VarChar, 50)
                .Parameters("@external_link").Value = newType
                .Parameters.Add("@menuitem", SqlDbType.Bit)
                .Parameters("@menuitem").Value = newMenu

                .Parameters.Add("@colOrder", SqlDbType.Int)
                ' ColumnOrder 0 is the value SetDefaultColumnOrder looks for in the first row
                ' before renumbering the list.
                .Parameters("@colOrder").Value = 0

                Dim strsql As String = srcCommand.CommandText.ToString
                Try
                    If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                    .ExecuteNonQuery()
                Catch exp As Exception
                    ' An insert failure is written straight into the response, and the method
                    ' carries on to refresh the grid.
                    Response.Write(exp.ToString)
                End Try
            End With

            ' Runs only when the session marks these links as "Top". It reuses the same command
            ' and connection for a second insert.
            If (Me.Session("Links") = "Top") Then
                With srcCommand
                    '--- Duplicate entry into child category starts here ---
                    .CommandType = CommandType.Text
                    .Connection = Me.SqlConn
                    Try
                        If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                        .CommandText = "select Count(*) from as_Pages where ParentID=" & prntid & " and PageType='Class'"
                        If CInt(.ExecuteScalar) > 0 Then
                            IsClass = True
                        End If
                    Catch ex As Exception
                        IsClass = False
                    End Try
                    ' LastID stays 0 if the lookup fails.
                    Dim LastID As Integer
                    Try
                        If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                        ' The highest ID under the parent is taken to be the row just inserted,
                        ' and it becomes the parent of the "Overview" row.
                        .CommandText = "select MAX (ID) from as_Pages where ParentID = " & prntid
                        LastID = Convert.ToInt32(srcCommand.ExecuteScalar())
                    Catch ex As Exception
                        Dim s As String = ex.ToString
                        IsClass = False
                    End Try
                    .CommandText = "Insert into as_Pages (PageName,Body,BodyHeading,TopPicture,RightPicture,RightPicDesc,ParentID,PageType,CanDelete,URL,samewindow,external_link,menuitem)  values(@PageName,@Body,@BodyHeading,@TopPicture,@RightPicture,@RightPicDesc,@ParentID,@PageType,@CanDelete,@url,@samewindow,@external_link,@menuitem)"
                    .Parameters.Add("@PageName2", SqlDbType.VarChar, 2048)
                    .Parameters("@PageName2").Value = "Overview"
                    .Parameters.Add("@Body2", SqlDbType.Text)
                    .Parameters("@Body2").Value = ""
                    .Parameters.Add("@BodyHeading2", SqlDbType.VarChar, 2048)
                    .Parameters("@BodyHeading2").Value = ""
                    .Parameters.Add("@TopPicture2", SqlDbType.VarChar, 1024)
                    .Parameters("@TopPicture2").Value = ""
                    .Parameters.Add("@RightPicture2", SqlDbType.VarChar, 1024)
                    .Parameters("@RightPicture2").Value = ""
                    .Parameters.Add("@RightPicDesc2", SqlDbType.VarChar, 2048)
                    .Parameters("@RightPicDesc2").Value = ""
                    .Parameters.Add("@ParentID2", SqlDbType.Int, 4)
                    .Parameters("@ParentID2").Value = LastID
                    .Parameters.Add("@PageType2", SqlDbType.VarChar, 50)
                    If (IsClass) Then
                        .Parameters("@PageType2").Value = "Class"
                    Else
                        .Parameters("@PageType2").Value = "Page"
                    End If
                    .Parameters.Add("@CanDelete2", SqlDbType.Bit)
                    .Parameters("@CanDelete2").Value = 1
                    .Parameters.Add("@URL", SqlDbType.VarChar, 2048)
                    .Parameters("@url").Value = newurl
                    .Parameters.Add("@samewindow", SqlDbType.Bit)
                    .Parameters("@samewindow").Value = newWindow
                    .Parameters.Add("@external_link", SqlDbType.VarChar, 50)
                    .Parameters("@external_link").Value = newType
                    .Parameters.Add("@menuitem", SqlDbType.Bit)
                    .Parameters("@menuitem").Value = newMenu

                    Dim strsql As String = srcCommand.CommandText.ToString
                    Try
                        If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
                        .ExecuteNonQuery()

                    Catch exp As Exception
                        ' A failure of the second insert is caught and not shown, so the grid
                        ' still refreshes.
                        strsql = exp.ToString
                    End Try


                End With
            End If

            '--- Set the Datasource of the DataView to DataSet, as it's not Automatically set (that I know of)
            Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
            ' Refill and rebind so the new row appears, using the stored sort.
            Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)
            Me.DG_Links.DataSource = New DataView(Me.DsViewChildPagesS1.Tables(0), "", Me.ViewState("SortBy") & _
                            Me.ViewState("Direction"), DataViewRowState.CurrentRows)
            Me.DG_Links.DataBind()
            If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()
        End If

        '--------------------------------------------------------------

    End Sub

    ''' <summary>
    ''' Deletes the row whose Delete button was clicked, using its DataKey. Unlike
    ''' delselected_Click, no child-count check runs first.
    ''' </summary>
    Private Sub DeleteRow(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)


        '--------------------------------------------------------------

        Dim srcCommand As New SqlClient.SqlCommand
        With srcCommand
            .Connection = Me.SqlConn
            .CommandType = CommandType.Text
            .Connection = Me.SqlConn
            If (Me.SqlConn.State = ConnectionState.Closed) Then Me.SqlConn.Open()
            ' The key is read from DataKeys at this item's index on the current page before the
            ' grid is rebound.
            .CommandText = "delete from as_pages where id = " & Integer.Parse(CStr(Me.DG_Links.DataKeys.Item(e.Item.ItemIndex))) & ""
            .ExecuteNonQuery()
        End With

        Me.DG_Links.EditItemIndex = -1
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        Me.DA_ChildLinks.Fill(Me.DsViewChildPagesS1)
        ' Same page-index clamp as delselected_Click. With 0 rows left, (0 − 1) \ 10 is 0 in VB
        ' integer division, so the index becomes 0.
        If Me.DG_Links.CurrentPageIndex > 0 AndAlso Me.DG_Links.CurrentPageIndex * Me.DG_Links.PageSize >= Me.DsViewChildPagesS1.Tables(0).Rows.Count Then
            Me.DG_Links.CurrentPageIndex = Math.Max(0, (Me.DsViewChildPagesS1.Tables(0).Rows.Count - 1) \ Me.DG_Links.PageSize)
        End If
        Me.DG_Links.DataSource = New DataView(Me.DsViewChildPagesS1.Tables(0), "", Me.ViewState("SortBy") & _
                            Me.ViewState("Direction"), DataViewRowState.CurrentRows)
        Me.DG_Links.DataBind()
        If (Me.SqlConn.State = ConnectionState.Open) Then Me.SqlConn.Close()

    End Sub

    ''' <summary>
    ''' Wires client script to the footer and edit rows so the URL textbox is disabled while the
    ''' link type is 'Internal'. The script uses each control's ClientID as its browser-side name.
    ''' </summary>
    Private Sub DG_Links_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_Links.ItemDataBound

        If (e.Item.ItemType = ListItemType.Footer) Then

            Dim drp As DropDownList = e.Item.FindControl("drpNewType")
            Dim txt As TextBox = e.Item.FindControl("txtNewURL")
            Dim drpString As String = drp.ClientID()
            Dim txtString As String = txt.ClientID()
            ' Runs when the type changes, so switching to 'Internal' disables the URL box at once.
            drp.Attributes.Add("onChange", "if(" + drpString + ".value == 'Internal'){ " + txtString + ".disabled = true;} else {" + txtString + ".disabled = false; }")
            ' Repeats the check on focus, so the box state matches the type even if the change
            ' event never fired.
            txt.Attributes.Add("onFocus", "if(" + drpString + ".value == 'Internal'){ " + txtString + ".disabled = true;} else { " + txtString + ".disabled = false; }")
            ' Keeps the same check as a standalone script block for the footer row in
            ' resetBtnScriptCb1.
            resetBtnScriptCb1 = "<Script Language='JavaScript'> if(" + drpString + ".value == 'Internal'){ " + txtString + ".disabled = true;} else {" + _
                                txtString + ".disabled = false; } if(" + drpString + ".value == 'Internal'){ " + txtString + ".disabled = true;} else { " + _
                                txtString + ".disabled = false; } </script>"

        End If
        ' The edit row uses drpType and txtEditURL, the same control IDs that
        ' DG_Links_UpdateCommand reads.
        If (e.Item.ItemType = ListItemType.EditItem) Then

            Dim drp As DropDownList = e.Item.FindControl("drpType")
            Dim txt As TextBox = e.Item.FindControl("txtEditURL")
            Dim drpString As String = drp.ClientID()
            Dim txtString As String = txt.ClientID()
            drp.Attributes.Add("onChange", "if(" + drpString + ".value == 'Internal'){ " + txtString + ".disabled = true;} else {" + txtString + ".disabled = false; }")
            txt.Attributes.Add("onFocus", "if(" + drpString + ".value == 'Internal'){ " + txtString + ".disabled = true;} else { " + txtString + ".disabled = false; }")
            ' Keeps the edit row's script block in resetBtnScriptCb. It is rebuilt each time a row
            ' is bound in edit mode.
            resetBtnScriptCb = "<Script Language='JavaScript'> if(" + drpString + ".value == 'Internal'){ " + txtString + ".disabled = true;} else {" + _
                                txtString + ".disabled = false; } if(" + drpString + ".value == 'Internal'){ " + txtString + ".disabled = true;} else { " + _
                                txtString + ".disabled = false; } </script>"


        End If

    End Sub

    Private Sub Page_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataBinding

    End Sub

End Class
