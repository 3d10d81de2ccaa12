' Lists the child pages of one parent page in an editable DataGrid and lets the user add, edit,
' delete, bulk-delete, sort and page through them. The parent ID is read from the request on first
' load and kept in ViewState("PageID"). Handlers re-fill the typed dataset through the
' GetChildPages procedure for that ID and, to rebind, wrap the table in a DataView sorted by
' ViewState("SortBy") and ViewState("Direction"). Writes go directly to as_Pages through ad-hoc
' SqlCommands on the page's one SqlConnection, which handlers open on demand and Page_Unload
' closes.
Option Explicit On
Option Strict On


Imports System.Configuration
Imports GalraRen.GlobalUtils
Imports System.Web.UI
Imports System.Web.UI.WebControls


Public Class MgrLinks
  Inherits System.Web.UI.Page
  ''' <summary>
  ''' Fills the GetChildPages table of DsViewChildPages1 via cmdGetChildPages; with
  ''' MissingSchemaAction.Error, a result column absent from the typed dataset makes Fill throw
  ''' instead of adding it.
  ''' </summary>
  Protected WithEvents DA_ChildLinks As System.Data.SqlClient.SqlDataAdapter
  Protected WithEvents cmdGetChildPages As System.Data.SqlClient.SqlCommand
  Protected WithEvents DsViewChildPages1 As GalraRen.dsViewChildPages
  Protected WithEvents DG_Links As System.Web.UI.WebControls.DataGrid
  Protected WithEvents pnlError As System.Web.UI.WebControls.Panel
  Protected WithEvents lblError As System.Web.UI.WebControls.Label
  ''' <summary>
  ''' Script text built in DG_Links_ItemDataBound for the edit row, repeating the Internal/URL
  ''' toggle that the row's event attributes apply.
  ''' </summary>
  Dim resetBtnScriptCb As String
  Dim resetBtnScriptCb1 As String

  Protected WithEvents delselected As System.Web.UI.WebControls.Button
  ''' <summary>
  ''' One connection shared by every command on the page; handlers open it only when closed, and
  ''' Fill returns it to the state it found it in.
  ''' </summary>
  Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.DA_ChildLinks = New System.Data.SqlClient.SqlDataAdapter
    Me.cmdGetChildPages = New System.Data.SqlClient.SqlCommand
    Me.SqlConn = New System.Data.SqlClient.SqlConnection
    Me.DsViewChildPages1 = New GalraRen.dsViewChildPages
    CType(Me.DsViewChildPages1, System.ComponentModel.ISupportInitialize).BeginInit()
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
    Me.SqlConn.ConnectionString = "data source=203.0.113.10;user id=sa;password=<password>;initial catalog=online_galraren"
    '
    'DsViewChildPages1
    '
    Me.DsViewChildPages1.DataSetName = "dsViewChildPages"
    Me.DsViewChildPages1.Locale = New System.Globalization.CultureInfo("en-US")
    CType(Me.DsViewChildPages1, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub

#End Region

  ''' <summary>
  ''' InitializeComponent must run first because it creates SqlConn; only after that can the
  ''' connection string be replaced from AppSettings("sConnection").
  ''' </summary>
  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()

    'Put user code to initalise the page here
    If SqlConn.State = ConnectionState.Closed Then
      ' ConnectionString may only be changed on a closed connection, hence the state check.
      SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
    End If
  End Sub

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'Put user code to initalise the page here
    If SqlConn.State = ConnectionState.Closed Then
      SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
    End If

    ' Only the first request reads the ID from the request; postbacks rely on ViewState("PageID")
    ' instead.
    If Not (Page.IsPostBack) Then

      ' Request("ID") searches query string, form, cookies and server variables; the value becomes
      ' the parent ID for every later query on this page.
      Me.ViewState("PageID") = CType(Request("ID"), String).ToString
      ' The Int parameter receives a string; SqlClient converts it when the command runs, so a
      ' non-numeric ID fails at Fill.
      Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
      Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)

      ' No sort is stored yet, so the first binding shows rows in the order the procedure returns
      ' them.
      DG_Links.DataSource = New DataView(Me.DsViewChildPages1.Tables(0))
      DG_Links.DataBind()

    End If

  End Sub

  ''' <summary>
  ''' Hides the pager when the rows fit on one page. With PageSize 10, ten rows hide it, while
  ''' eleven still show it.
  ''' </summary>
  Private Sub DG_Links_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_Links.ItemCreated
    If e.Item.ItemType = ListItemType.Pager Then
      If Me.DsViewChildPages1.Tables(0).Rows().Count <= DG_Links.PageSize Then
        e.Item.Visible = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handles the custom commands; Edit, Update, Cancel, Sort and paging arrive through their own
  ''' events below.
  ''' </summary>
  Private Sub DG_Links_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Links.ItemCommand

    ' Trim lets a CommandName with stray spaces still match; the match stays case-sensitive.
    Select Case e.CommandName.Trim

      Case "Insert"
        Me.InserNewRow(source, e)

      Case "Delete"
        Me.DeleteRow(source, e)

      Case "MoveUp"
        'First determine if it is possible to move up
        'We get the ID of the previous record, if another exists
        Dim oCmd As New SqlClient.SqlCommand
        With oCmd
          ' Looks for a row with the same parent and a lower ID than the clicked one, whose ID
          ' comes from CommandArgument.
          .CommandText = "SELECT TOP 1 ID FROM(as_Pages) WHERE (ID<@ID) AND (ParentID=@ParentID)"
          .Parameters.AddWithValue("@ID", e.CommandArgument.ToString())
          .Parameters.AddWithValue("@ParentID", Me.ViewState("PageID").ToString())
          .CommandType = CommandType.Text
          .Connection = Me.SqlConn
          If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()

          ' ExecuteScalar gives Nothing when no row matches and DBNull when the value is null, so
          ' both are tested.
          Dim PrevID As Object = oCmd.ExecuteScalar
          If PrevID IsNot Nothing AndAlso Not IsDBNull(PrevID) Then
            Dim iPrevID As Integer = CType(PrevID.ToString, Integer)
            .CommandText = "SELECT TOP 1 ID FROM(as_Pages) WHERE (ID<@ID) AND (ParentID=@ParentID)"
          End If

        End With

        'Now we have to refresh the datagrid
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)

        Dim topDv As New DataView(Me.DsViewChildPages1.Tables(0), "", CType(Me.ViewState("SortBy"), String) & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)

      Case "MoveDown"
        'Now we have to refresh the datagrid
        Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
        Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)

        Dim downDv As New DataView(Me.DsViewChildPages1.Tables(0), "", CType(Me.ViewState("SortBy"), String) & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)

    End Select

  End Sub

  ''' <summary>
  ''' Paging runs over the whole refilled table, so the view must be rebuilt with the saved sort to
  ''' keep the user's order across pages.
  ''' </summary>
  Private Sub DG_Links_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DG_Links.PageIndexChanged
    DG_Links.CurrentPageIndex = e.NewPageIndex
    Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
    Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)
    ' SortBy "PageName" and Direction " DESC " give the sort "PageName DESC "; when neither is
    ' stored both casts yield Nothing, the sort string is empty and the view is unsorted.
    DG_Links.DataSource = New DataView(Me.DsViewChildPages1.Tables(0), "", CType(Me.ViewState("SortBy"), String) & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)
    DG_Links.DataBind()
  End Sub

  Private Sub DG_Links_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DG_Links.SortCommand
    ' Leaves edit mode, since reordering would make the edit index point at a different row.
    DG_Links.EditItemIndex = -1

    'Get the fresh data from the DB
    Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
    Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)

    Me.ViewState("SortBy") = e.SortExpression
    'Toggle the sort direction
    If CType(Me.ViewState("Direction"), String) = "" Then
      ' The surrounding spaces let the direction be appended directly to a column name.
      Me.ViewState("Direction") = " ASC "
    ElseIf CType(Me.ViewState("Direction"), String).Trim = "ASC" Then
      Me.ViewState("Direction") = " DESC "
    Else
      Me.ViewState("Direction") = " ASC "
    End If

    ' Uses the new expression directly, the same value just stored in SortBy.
    DG_Links.DataSource = New DataView(Me.DsViewChildPages1.Tables(0), "", e.SortExpression & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)
    DG_Links.DataBind()
  End Sub

  Private Sub delselected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delselected.Click
    'Here we check which rows are checked and delete them if possible
    For Each dgi As DataGridItem In DG_Links.Items
      ' Header, footer and pager rows carry no selection checkbox and are skipped.
      If dgi.ItemType = ListItemType.Item Or dgi.ItemType = ListItemType.AlternatingItem Then
        ' The first cell's second child control must be the CheckBox, otherwise the cast throws;
        ' its ToolTip holds the row's page ID.
        Dim chk As CheckBox = CType(CType(dgi.Cells(0), TableCell).Controls(1), CheckBox)
        If chk.Checked Then
          'Delete the record
          Dim oCmd As New SqlClient.SqlCommand
          With oCmd
            .Connection = Me.SqlConn
            .CommandType = CommandType.Text
            .Connection = Me.SqlConn
            If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()
            ' The ToolTip is cast to Integer before the Try, so a non-numeric ToolTip throws here
            ' and ends the loop.
            .CommandText = "Select count(*) from as_Pages where ParentID=" & CType(chk.ToolTip.ToString, Integer).ToString
            Try
              Dim oCount As Object = .ExecuteScalar
              ' Pages that still have children are kept and a message is shown, while the other
              ' checked rows are still deleted.
              If Not IsDBNull(oCount) And (CType(oCount.ToString, Integer) > 0) Then
                pnlError.Visible = True
                lblError.Text = "Some of the pages cannot be deleted, as they have one or more child page records!"
              Else
                .CommandText = "Delete from as_Pages where ID=" & CType(chk.ToolTip.ToString, Integer).ToString
                .ExecuteNonQuery()
              End If
            Catch ex As Exception
              Dim exMsg As String = ""
              pnlError.Visible = True
              lblError.Text = "Some of the pages could not be deleted."
            End Try
          End With
        End If
      End If
    Next

    Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
    Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)
    ' After deletes the current page may be past the end: PageSize 10, index 2, rows down to 20
    ' gives 2*10 >= 20, so the index becomes (20-1)\10 = 1; with 0 rows, -1\10 truncates to 0.
    If DG_Links.CurrentPageIndex > 0 AndAlso DG_Links.CurrentPageIndex * DG_Links.PageSize >= Me.DsViewChildPages1.Tables(0).Rows.Count Then
      DG_Links.CurrentPageIndex = Math.Max(0, (Me.DsViewChildPages1.Tables(0).Rows.Count - 1) \ DG_Links.PageSize)
    End If

    DG_Links.DataSource = New DataView(Me.DsViewChildPages1.Tables(0), "", CType(Me.ViewState("SortBy"), String) & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)
    DG_Links.DataBind()
  End Sub

  ''' <summary>
  ''' Hides the footer so the insert row cannot be used while a row is being edited.
  ''' </summary>
  Private Sub DG_Links_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Links.EditCommand

    DG_Links.ShowFooter = False
    ' ItemIndex and EditItemIndex both count from the top of the current page, so the rebind must
    ' use the same sort and page to put the editor on the clicked row.
    DG_Links.EditItemIndex = e.Item.ItemIndex

    Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
    Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)

    DG_Links.DataSource = New DataView(Me.DsViewChildPages1.Tables(0), "", CType(Me.ViewState("SortBy"), String) & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)
    DG_Links.DataBind()

  End Sub

  Private Sub DG_Links_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Links.CancelCommand
    ' Restores the insert footer that DG_Links_EditCommand hid.
    DG_Links.ShowFooter = True
    DG_Links.EditItemIndex = -1
    Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
    Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)

    DG_Links.DataSource = New DataView(Me.DsViewChildPages1.Tables(0), "", CType(Me.ViewState("SortBy"), String) & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)
    DG_Links.DataBind()

  End Sub

  Private Sub DG_Links_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_Links.UpdateCommand

    Dim oCmd As New SqlClient.SqlCommand
    With oCmd
      .Connection = Me.SqlConn
      .CommandType = CommandType.Text
      .Connection = Me.SqlConn
      If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()

      Dim newSamewindow As Integer = 0
      ' The edit controls are looked up inside the second cell of the edited item.
      If (CType(CType(e.Item.Cells(1), TableCell).FindControl("chkNewWindow"), CheckBox).Checked) Then
        newSamewindow = 1
      Else
        newSamewindow = 0
      End If

      Dim newurl As String = CType(CType(e.Item.Cells(1), TableCell).FindControl("txtEditURL"), TextBox).Text

      'Delete http style formating
      newurl = newurl.ToLower
      newurl = newurl.Replace("http://", "")


      If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()

      ' DataKeys is indexed by the item's index on the current page, giving the key of the edited
      ' row; Int32.Parse throws if that key is not numeric.
      .CommandText = "update as_pages set pagename=@pagename, url=@url, external_link=@external_link, samewindow=@samewindow where id = " & Int32.Parse(CStr(DG_Links.DataKeys(e.Item.ItemIndex))) & ""
      .Parameters.AddWithValue("@pagename", CType(CType(e.Item.Cells(1), TableCell).FindControl("txtLinkName"), TextBox).Text)
      .Parameters.AddWithValue("@url", newurl)
      .Parameters.AddWithValue("@external_link", CType(CType(e.Item.Cells(1), TableCell).FindControl("drpType"), DropDownList).SelectedValue)
      .Parameters.AddWithValue("@samewindow", newSamewindow)

      .ExecuteNonQuery()

    End With

    ' Leaves edit mode before the rebind so the row shows as a normal item.
    DG_Links.EditItemIndex = -1
    Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
    Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)

    DG_Links.DataSource = New DataView(Me.DsViewChildPages1.Tables(0), "", CType(Me.ViewState("SortBy"), String) & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)
    DG_Links.DataBind()

    ' Fill leaves an already open connection open, so the connection opened above is closed here.
    If Me.SqlConn.State = ConnectionState.Open Then Me.SqlConn.Close()
    DG_Links.ShowFooter = True
  End Sub

  ''' <summary>
  ''' Adds a page under the current parent from the footer row's controls; when Session("Links") is
  ''' "Top" it also adds a child page named "Overview" beneath the new one.
  ''' </summary>
  Private Sub InserNewRow(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
    Dim NewID As Integer
    Dim strCommand, strSql As String

    Dim strNewHeading As String = CType(e.Item.FindControl("txtNewLinkName"), TextBox).Text
    Dim strNewURL As String = CType(e.Item.FindControl("txtNewURL"), TextBox).Text
    Dim chkwin As Boolean = CType(e.Item.FindControl("chkWindow"), CheckBox).Checked
    Dim drpnewtype As String
    drpnewtype = CType(e.Item.FindControl("drpNewType"), DropDownList).SelectedValue

    strNewURL = strNewURL.ToLower
    strNewURL = strNewURL.Replace("http://", "")

    Dim oCommand As New SqlClient.SqlCommand()

    Dim WillBeClass As Boolean = False  ' determines if we are now creating a class

    ' The parent ID from ViewState must parse as an Integer, otherwise the insert throws before
    ' anything is written.
    Dim tempParentID As Integer = CType(Me.ViewState("PageID").ToString.Trim, Integer)

    ' An empty address adds nothing unless the link is Internal, and the grid is not rebound.
    If (strNewURL = "" And drpnewtype <> "Internal") Or strNewURL = "enter url here..." Then

    Else


      ' This same command object is reused for the second insert below.
      With oCommand
        .CommandType = CommandType.Text
        .Connection = Me.SqlConn

        ' determine if we are now creating a class!
        Try
          If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()
          ' If any sibling under the parent is already a Class, the new page becomes a Class too;
          ' a failing query falls back to Page.
          .CommandText = "select Count(*) from as_Pages where ParentID=" & tempParentID & " and PageType='Class'"
          If CType(.ExecuteScalar, Integer) > 0 Then WillBeClass = True
        Catch ex As Exception
          WillBeClass = False
        End Try

        ' create the first page -- The Good One here:
        .CommandText = "Insert into as_Pages (PageName,Body,BodyHeading,TopPicture," & _
        "RightPicture,RightPicDesc,ParentID,PageType,CanDelete,URL,samewindow,external_link)  values(@PageName,@Body," & _
        "@BodyHeading,@TopPicture,@RightPicture,@RightPicDesc,@ParentID,@PageType,@CanDelete,@url,@samewindow,@external_link)"

        .Parameters.Add("@PageName", SqlDbType.VarChar, 2048)
        .Parameters("@PageName").Value = strNewHeading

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
        .Parameters("@ParentID").Value = tempParentID

        .Parameters.Add("@PageType", SqlDbType.VarChar, 50)
        If WillBeClass Then
          .Parameters("@PageType").Value = "Class"
        Else
          .Parameters("@PageType").Value = "Page"
        End If

        .Parameters.Add("@CanDelete", SqlDbType.Bit)
        ' Pages added here are always marked deletable.
        .Parameters("@CanDelete").Value = 1

        .Parameters.Add("@URL", SqlDbType.VarChar, 2048)
        .Parameters("@url").Value = strNewURL


        ' Add new parameter to add to db
        .Parameters.Add("@samewindow", SqlDbType.Bit)
        .Parameters("@samewindow").Value = chkwin

        ' Add new parameter to add to db
        .Parameters.Add("@external_link", SqlDbType.VarChar, 50)
        .Parameters("@external_link").Value = drpnewtype


        strCommand = oCommand.CommandText.ToString

        Try
          If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()
          ' A failed insert shows the error panel, but the method still goes on to the optional
          ' second insert and the rebind.
          .ExecuteNonQuery()
        Catch ex As Exception
          pnlError.Visible = True
          lblError.Text = "The link could not be added."
        End Try
      End With

      ' NOW A TOP EMPTY PAGE
      If CType(Session("Links"), String) = "Top" Then


        ' The class check repeats for the second row, with the same parent and therefore the same
        ' answer as before.
        With oCommand
          .CommandType = CommandType.Text
          .Connection = Me.SqlConn

          ' determine if we are now creating a class!
          Try
            If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()
            .CommandText = "select Count(*) from as_Pages where ParentID=" & tempParentID & " and PageType='Class'"
            If CType(.ExecuteScalar, Integer) > 0 Then WillBeClass = True
          Catch ex As Exception
            WillBeClass = False
          End Try

          ' get an ID
          Try
            If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()
            ' Takes the highest ID among the parent's children as the row just inserted, so the
            ' Overview page becomes its child.
            .CommandText = "select MAX (ID) from as_Pages where ParentID = " & tempParentID
            NewID = Convert.ToInt32(oCommand.ExecuteScalar)
          Catch ex As Exception
            strSql = ex.ToString
            WillBeClass = False
          End Try


          ' create the first page -- The Good One here:
          .CommandText = "Insert into as_Pages (PageName,Body,BodyHeading,TopPicture," & _
          "RightPicture,RightPicDesc,ParentID,PageType,CanDelete,URL,samewindow,external_link)  values(@PageName2,@Body2," & _
          "@BodyHeading2,@TopPicture2,@RightPicture2,@RightPicDesc2,@ParentID2,@PageType2,@CanDelete2,@url,@samewindow,@external_link)"

          ' Clearing is needed because the first insert left @url, @samewindow and @external_link
          ' on the command, and adding them again would duplicate the names.
          .Parameters.Clear()
          .Parameters.Add("@PageName2", SqlDbType.VarChar, 2048)
          ' The Overview row copies the new link's URL, window flag and link type but hangs under
          ' NewID, not under the current parent.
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
          .Parameters("@ParentID2").Value = NewID

          .Parameters.Add("@PageType2", SqlDbType.VarChar, 50)
          If WillBeClass Then
            .Parameters("@PageType2").Value = "Class"
          Else
            .Parameters("@PageType2").Value = "Page"
          End If

          .Parameters.Add("@CanDelete2", SqlDbType.Bit)
          .Parameters("@CanDelete2").Value = 1

          .Parameters.Add("@URL", SqlDbType.VarChar, 2048)
          .Parameters("@url").Value = strNewURL


          ' Add new parameter to add to db
          .Parameters.Add("@samewindow", SqlDbType.Bit)
          .Parameters("@samewindow").Value = chkwin

          ' Add new parameter to add to db
          .Parameters.Add("@external_link", SqlDbType.VarChar, 50)
          .Parameters("@external_link").Value = drpnewtype

          strSql = oCommand.CommandText.ToString

          Try
            If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()
            ' A failure here is caught without showing the error panel.
            .ExecuteNonQuery()

          Catch oEx As Exception
            strSql = oEx.ToString

          End Try

        End With

      End If  ' END IF Session("links") = top

      'Now we have to refresh the datagrid
      Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
      Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)

      DG_Links.DataSource = New DataView(Me.DsViewChildPages1.Tables(0), "", CType(Me.ViewState("SortBy"), String) & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)
      DG_Links.DataBind()

      If Me.SqlConn.State = ConnectionState.Open Then Me.SqlConn.Close()

    End If


  End Sub

  ''' <summary>
  ''' Deletes the clicked row by its DataKeys value, without the child-page check that
  ''' delselected_Click performs.
  ''' </summary>
  Private Sub DeleteRow(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
    Dim oCommand As New SqlClient.SqlCommand

    With oCommand
      .Connection = Me.SqlConn
      .CommandType = CommandType.Text
      .Connection = Me.SqlConn
      If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()

      .CommandText = "delete from as_pages where id = " & Int32.Parse(CStr(DG_Links.DataKeys(e.Item.ItemIndex))) & ""

      .ExecuteNonQuery()

    End With

    DG_Links.EditItemIndex = -1
    Me.DA_ChildLinks.SelectCommand.Parameters("@PageID").Value = Me.ViewState("PageID").ToString
    Me.DA_ChildLinks.Fill(Me.DsViewChildPages1)
    ' Same page-index correction as in delselected_Click, for when the deleted row was the last
    ' one on the final page.
    If DG_Links.CurrentPageIndex > 0 AndAlso DG_Links.CurrentPageIndex * DG_Links.PageSize >= Me.DsViewChildPages1.Tables(0).Rows.Count Then
      DG_Links.CurrentPageIndex = Math.Max(0, (Me.DsViewChildPages1.Tables(0).Rows.Count - 1) \ DG_Links.PageSize)
    End If

    DG_Links.DataSource = New DataView(Me.DsViewChildPages1.Tables(0), "", CType(Me.ViewState("SortBy"), String) & CType(Me.ViewState("Direction"), String), DataViewRowState.CurrentRows)
    DG_Links.DataBind()
    If Me.SqlConn.State = ConnectionState.Open Then Me.SqlConn.Close()
  End Sub

  ''' <summary>
  ''' Wires client script so choosing the Internal link type disables the URL box; this matches
  ''' InserNewRow, which accepts an empty URL only for Internal links.
  ''' </summary>
  Private Sub DG_Links_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_Links.ItemDataBound

    If e.Item.ItemType = ListItemType.Footer Then

      ' create footer row
      Dim drp As DropDownList = CType(e.Item.FindControl("drpNewType"), DropDownList)
      Dim txt As TextBox = CType(e.Item.FindControl("txtNewURL"), TextBox)
      Dim drpID As String = drp.ClientID
      Dim txtID As String = txt.ClientID
      ' The script names the controls by ClientID as bare identifiers, relying on the browser
      ' exposing element ids as global names.
      drp.Attributes.Add("onChange", "if(" & drpID & ".value == 'Internal'){ " & txtID & ".disabled = true;} else {" & txtID & ".disabled = false; }")
      ' onFocus repeats the check so the box is disabled even if the dropdown already held
      ' Internal when the row rendered.
      txt.Attributes.Add("onFocus", "if(" & drpID & ".value == 'Internal'){ " & txtID & ".disabled = true;} else { " & txtID & ".disabled = false; }")

      Me.resetBtnScriptCb1 = "<Script Language='JavaScript'> if(" & drpID & ".value == 'Internal'){ " & txtID & _
      ".disabled = true;} else {" & txtID & _
      ".disabled = false; } if(" & drpID & ".value == 'Internal'){ " & txtID & ".disabled = true;} else { " & txtID & _
      ".disabled = false; } </script>"

    End If

    ' create the edit mode
    If e.Item.ItemType = ListItemType.EditItem Then
      ' The edit row gets the same toggle, using its own dropdown and URL box.
      Dim drp As DropDownList = CType(e.Item.FindControl("drpType"), DropDownList)
      Dim txt As TextBox = CType(e.Item.FindControl("txtEditURL"), TextBox)
      Dim drpID As String = drp.ClientID
      Dim txtID As String = txt.ClientID
      drp.Attributes.Add("onChange", "if(" & drpID & ".value == 'Internal'){ " & txtID & ".disabled = true;} else {" & txtID & ".disabled = false; }")
      txt.Attributes.Add("onFocus", "if(" & drpID & ".value == 'Internal'){ " & txtID & ".disabled = true;} else { " & txtID & ".disabled = false; }")

      Me.resetBtnScriptCb = "<Script Language='JavaScript'> if(" & drpID & ".value == 'Internal'){ " & txtID & _
      ".disabled = true;} else {" & txtID & _
      ".disabled = false; } if(" & drpID & ".value == 'Internal'){ " & txtID & ".disabled = true;} else { " & txtID & _
      ".disabled = false; } </script>"

    End If

  End Sub

  ''' <summary>
  ''' Closes the shared connection left open by handlers such as delselected_Click that open it
  ''' without closing it.
  ''' </summary>
  Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
    If Me.SqlConn.State = ConnectionState.Open Then Me.SqlConn.Close()
  End Sub
End Class
