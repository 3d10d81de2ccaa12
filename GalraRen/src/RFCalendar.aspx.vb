Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Configuration

''' <summary>
''' Shows a calendar of events for one fixed page ID to sessions logged in as FRC, with a list of
''' the selected day's events that can be deleted and an add control for new ones. GetData is the
''' central loader: it fills one dataset with the selected day's events through a stored procedure
''' and another with every event for the page, then binds the whole page. EventList binds to the
''' day's dataset, while DayRender reads the all-events dataset to put up to two linked previews in
''' each day cell. Calendar changes, deletions and additions each call GetData again. The connection
''' is shared by all commands, and Page_Unload closes it if a delete left it open.
''' </summary>
Public Class RFCalendar
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.daEvents = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdDelEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdInsEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdGetEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdSetEvents = New System.Data.SqlClient.SqlCommand
        Me.DsEvents1 = New dsEvents
        Me.daAllEvents = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdAllEvents = New System.Data.SqlClient.SqlCommand
        Me.DsAllEvents1 = New dsAllEvents
        Me.daViewPage = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdGetViewPage = New System.Data.SqlClient.SqlCommand
        CType(Me.DsEvents1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsAllEvents1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Online_galraren;persist security info=Fal" & _
            "se;user id=sa;workstation id=devhost.example;packet size=4096"
        '
        'daEvents
        '
        Me.daEvents.DeleteCommand = Me.cmdDelEvent
        Me.daEvents.InsertCommand = Me.cmdInsEvent
        Me.daEvents.SelectCommand = Me.cmdGetEvent
        Me.daEvents.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetEvents", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("EventID", "EventID"), New System.Data.Common.DataColumnMapping("PageID", "PageID"), New System.Data.Common.DataColumnMapping("EventDate", "EventDate"), New System.Data.Common.DataColumnMapping("Details", "Details")})})
        Me.daEvents.UpdateCommand = Me.cmdSetEvents
        '
        'cmdDelEvent
        '
        Me.cmdDelEvent.CommandText = "[DelEvents]"
        Me.cmdDelEvent.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdDelEvent.Connection = Me.SqlConn
        Me.cmdDelEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdDelEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@EventID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "EventID", System.Data.DataRowVersion.Original, Nothing))
        '
        'cmdInsEvent
        '
        Me.cmdInsEvent.CommandText = "[InsEvents]"
        Me.cmdInsEvent.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdInsEvent.Connection = Me.SqlConn
        Me.cmdInsEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "PageID", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@EventDate", System.Data.SqlDbType.DateTime, 8, "EventDate"))
        Me.cmdInsEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Details", System.Data.SqlDbType.VarChar, 7168, "Details"))
        '
        'cmdGetEvent
        '
        Me.cmdGetEvent.CommandText = "[GetEvents]"
        Me.cmdGetEvent.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetEvent.Connection = Me.SqlConn
        Me.cmdGetEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@EventDate", System.Data.SqlDbType.DateTime, 8))
        '
        'cmdSetEvents
        '
        Me.cmdSetEvents.CommandText = "[SetEvents]"
        Me.cmdSetEvents.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdSetEvents.Connection = Me.SqlConn
        Me.cmdSetEvents.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdSetEvents.Parameters.Add(New System.Data.SqlClient.SqlParameter("@EventID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "EventID", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdSetEvents.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Details", System.Data.SqlDbType.VarChar, 7168, "Details"))
        '
        'DsEvents1
        '
        Me.DsEvents1.DataSetName = "dsEvents"
        Me.DsEvents1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsEvents1.Namespace = "http://www.tempuri.org/dsEvents.xsd"
        '
        'daAllEvents
        '
        Me.daAllEvents.SelectCommand = Me.cmdAllEvents
        Me.daAllEvents.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "as_Events", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("EventID", "EventID"), New System.Data.Common.DataColumnMapping("PageID", "PageID"), New System.Data.Common.DataColumnMapping("EventDate", "EventDate"), New System.Data.Common.DataColumnMapping("Details", "Details")})})
        '
        'cmdAllEvents
        '
        Me.cmdAllEvents.CommandText = "SELECT EventID, PageID, EventDate, Details FROM as_Events where PageID=@PageID O" & _
            "RDER BY EventDate"
        Me.cmdAllEvents.Connection = Me.SqlConn
        Me.cmdAllEvents.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "PageID", System.Data.DataRowVersion.Current, Nothing))
        '
        'DsAllEvents1
        '
        Me.DsAllEvents1.DataSetName = "dsAllEvents"
        Me.DsAllEvents1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsAllEvents1.Namespace = "http://www.tempuri.org/dsAllEvents.xsd"
        '
        'daViewPage
        '
        Me.daViewPage.SelectCommand = Me.cmdGetViewPage
        Me.daViewPage.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetPageInfo", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID"), New System.Data.Common.DataColumnMapping("RightPicDesc", "RightPicDesc")})})
        '
        'cmdGetViewPage
        '
        Me.cmdGetViewPage.CommandText = "[GetPageInfo]"
        Me.cmdGetViewPage.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetViewPage.Connection = Me.SqlConn
        Me.cmdGetViewPage.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetViewPage.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        CType(Me.DsEvents1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsAllEvents1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

#Region "  Page Fields "

#End Region
    Protected WithEvents ECalender As System.Web.UI.WebControls.Calendar
    Protected WithEvents EventList As System.Web.UI.WebControls.DataList
    Protected WithEvents daEvents As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdGetEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdInsEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdSetEvents As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdDelEvent As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Holds only the events of the selected day, filled by the GetEvents procedure; EventList
    ''' binds to it.
    ''' </summary>
    Protected WithEvents DsEvents1 As GalraRen.dsEvents
    Protected WithEvents AddEvent1 As GalraRen.AddEvent
    Protected WithEvents daAllEvents As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdAllEvents As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Holds every event for the page ordered by date; DayRender reads it for the cell previews.
    ''' </summary>
    Protected WithEvents DsAllEvents1 As GalraRen.dsAllEvents
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' Carries the page ID as text; GetData and Page_Load convert it with CInt, so it must hold a
    ''' whole number.
    ''' </summary>
    Protected WithEvents lblID As System.Web.UI.WebControls.Label
    Protected WithEvents daViewPage As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents lnkLogout As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdGetViewPage As System.Data.SqlClient.SqlCommand

#Region " Constructors "


#End Region

#Region " Page_Init "

    ''' <summary>
    ''' InitializeComponent runs on every request, so the adapters, commands and both datasets start
    ''' new and empty each time.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
        If SqlConn.State = ConnectionState.Closed Then
            ' The configured connection string replaces the one set by the designer.
            SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
        End If
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Must run after lblID holds a page ID; both Fill calls open and close the connection
    ''' themselves when it is closed, and leave it open when it is already open.
    ''' </summary>
    Private Sub GetData()

        ' The page ID is read from the label so postbacks reuse the value set on the first load.
        daEvents.SelectCommand.Parameters("@PageID").Value = CInt(lblID.Text)
        ' The date goes in as unpadded year-month-day text built from the calendar selection, not
        ' as a Date value.
        daEvents.SelectCommand.Parameters("@EventDate").Value = ECalender.SelectedDate.Year & "-" & ECalender.SelectedDate.Month & "-" & ECalender.SelectedDate.Day
        daEvents.Fill(DsEvents1)

        If DsEvents1.Tables(0).Rows.Count <= 0 Then
            ' With no events for the day, a placeholder row with EventID -1 is added so the list
            ' still binds; EventList_DataBinding hides the list when the first EventID is not
            ' above zero.
            DsEvents1.Tables(0).Rows.Add(New Object() {"-1", "-1", Today.Date, ""})
        End If

        ' Loads all events for the page regardless of date, for the calendar cells rather than the
        ' list.
        With daAllEvents
            .SelectCommand.Parameters("@PageID").Value = CInt(lblID.Text)
            .Fill(DsAllEvents1)
        End With
        ' Binding the whole page raises EventList.DataBinding, which decides whether the list
        ' shows.
        DataBind()

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A request that starts a new session has no login, so it is sent to the home page.
        If (Not Session.IsNewSession) Then

            ' Response.Redirect with True ends the response, so no code after a redirect runs.
            If (Session("LoginType") Is Nothing) Then
                Response.Redirect("default.aspx", True)
            Else
                ' Only LoginType "FRC" may stay; any other value is redirected.
                If (Session("LoginType").ToString.Trim() = "FRC") Then
                Else
                    Response.Redirect("default.aspx", True)
                End If
            End If

            'Put user code to initialize the page here
            If SqlConn.State = ConnectionState.Closed Then
                SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
            End If

            ' Only the first request loads data here; postbacks reload through the calendar,
            ' delete and add handlers, or through DayRender.
            If Not Page.IsPostBack Then
                ' The page ID is fixed and kept in the label, so it survives postbacks through
                ' view state.
                lblID.Text = 261
                ' Both dates are set so the current month is shown with today selected and listed.
                ECalender.VisibleDate = Date.Now
                ECalender.SelectedDate = Date.Now
                GetData()
            End If
            ' Set on every request so the add control always uses the current selection.
            AddEvent1.PageID = CInt(lblID.Text)
            AddEvent1.EventDate = ECalender.SelectedDate

        Else
            Response.Redirect("default.aspx", True)

        End If

    End Sub

    Private Sub ECalender_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ECalender.SelectionChanged
        GetData()
    End Sub

    ''' <summary>
    ''' For example, moving from a visible November to a visible January gives (1 * 12) + 1 - 11 =
    ''' 2, so the selection shifts two months and stays in step with the shown month.
    ''' </summary>
    Private Sub ECalender_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles ECalender.VisibleMonthChanged
        'This event will fire when click on Next 2 or Prev 2 Changed
        'Do not change
        ECalender.SelectedDate = ECalender.SelectedDate.AddMonths((e.NewDate.Year - e.PreviousDate.Year) * 12 + e.NewDate.Month - e.PreviousDate.Month)
        GetData()
    End Sub

    ''' <summary>
    ''' Runs once per rendered day cell. On a postback that never called GetData, the fresh datasets
    ''' are empty, so the first cell fills them. If the page has no events, the check stays true and
    ''' each cell loads again.
    ''' </summary>
    Private Sub ECalender_DayRender(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DayRenderEventArgs) Handles ECalender.DayRender
        'This will fire when after refreash
        If DsAllEvents1.Tables.Count <= 0 OrElse DsAllEvents1.Tables(0).Rows.Count <= 0 Then GetData()

        Dim dRow As DataRow
        If DsAllEvents1.Tables.Count > 0 AndAlso DsAllEvents1.Tables(0).Rows.Count > 0 Then
            ' cnt counts only events with non-empty details, so blank entries neither get a
            ' preview nor count toward the two-preview limit.
            Dim cnt As Integer = 0
            Dim sDetail As String = ""
            Dim sTitle As String = ""

            For Each dRow In DsAllEvents1.Tables(0).Rows

                ' Equals compares the full DateTime, so an event matches a day only when its
                ' stored time part is midnight.
                If e.Day.Date.Equals(CDate(dRow.Item("EventDate"))) Then
                    If dRow("Details").ToString.Length > 0 Then

                        sTitle = (dRow.Item("Details"))
                        ' Previews are cut to 20 characters before HTML encoding.
                        If sTitle.Length > 20 Then
                            sTitle = sTitle.Substring(0, 20)
                        End If

                        ' The second preview on a day gets the "More" suffix; the loop stops after
                        ' two previews, so later events show only in the day list.
                        If cnt = 1 Then
                            Dim day As New HyperLink
                            With day
                                If Not Trim(sTitle) = "" Then
                                    .Text = HttpUtility.HtmlEncode(sTitle) & "<BR>...&nbsp;More &gt<BR>"
                                    ' The postback argument is the number of days since 1/1/2000,
                                    ' the same form the Calendar control uses for its own day
                                    ' links, so clicking a preview selects that day.
                                    .NavigateUrl = "javascript:__doPostBack('ECalender','" & _
                                                   (e.Day.Date.Subtract(CDate("1/1/2000"))).Days & "')"
                                    .CssClass = "navCalender"
                                End If
                            End With
                            e.Cell.Controls.Add(New LiteralControl("<BR>&nbsp;<b>·</b>"))
                            e.Cell.Controls.Add(day)
                        Else
                            Dim day As New HyperLink
                            With day
                                If Not Trim(sTitle) = "" Then
                                    .Text = HttpUtility.HtmlEncode(sTitle)
                                    .NavigateUrl = "javascript:__doPostBack('ECalender','" & _
                                              (e.Day.Date.Subtract(CDate("1/1/2000"))).Days & "')"

                                    .CssClass = "navCalender"
                                End If
                            End With
                            e.Cell.Controls.Add(New LiteralControl("<BR>&nbsp;<b>·</b>"))
                            e.Cell.Controls.Add(day)
                        End If
                        cnt += 1
                        If cnt >= 2 Then Exit For
                    End If
                End If
            Next
            ' Clicking anywhere in the cell selects the day, using the same argument as the
            ' preview links.
            e.Cell.Attributes.Add("onclick", "javascript:__doPostBack('ECalender','" & _
                                                                (e.Day.Date.Subtract(CDate("1/1/2000"))).Days & "')")
        End If

    End Sub

    ''' <summary>
    ''' Only the DeleteSelected command is handled; any other command name does nothing.
    ''' </summary>
    Private Sub EventList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles EventList.ItemCommand

        If (e.CommandName = "DeleteSelected") Then

            'Here, we'll loop through all the rows of the list.
            For Each item As DataListItem In EventList.Items

                'Get a reference to the CheckBox control and find out 
                'if it's checked.
                Dim chkDelete As CheckBox
                ' The checkbox is expected at position 1 in each item's controls, and its ToolTip
                ' holds the EventID.
                chkDelete = CType(item.Controls(1), CheckBox)

                If chkDelete.Checked Then

                    ' Each checked item runs one DeleteEvents call with its EventID; CInt fails if
                    ' the ToolTip is not numeric.
                    daEvents.DeleteCommand.Parameters("@EventID").Value = CInt(chkDelete.ToolTip)

                    ' ExecuteNonQuery needs an open connection, unlike Fill, which opens and
                    ' closes it on its own.
                    If SqlConn.State = ConnectionState.Closed Then
                        ' An opened connection stays open for the rest of the request; later Fill
                        ' calls reuse it and Page_Unload closes it.
                        SqlConn.Open()
                    End If

                    daEvents.DeleteCommand.ExecuteNonQuery()

                End If
            Next item

            ' Reload so both the day list and the cell previews leave out the deleted events.
            GetData()


        End If

    End Sub

    ''' <summary>
    ''' Raised by DataBind in GetData, after the day's dataset has been filled and a placeholder
    ''' added if needed.
    ''' </summary>
    Private Sub EventList_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles EventList.DataBinding
        If DsEvents1.Tables.Count <= 0 AndAlso DsEvents1.Tables(0).Rows.Count <= 0 Then
            EventList.Visible = False
        Else
            ' The placeholder row has EventID -1, so this shows the list only for real events.
            If CInt(DsEvents1.Tables(0).Rows(0).Item(0)) > 0 Then
                EventList.Visible = True
            Else
                EventList.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised for every item, including when items are rebuilt from view state on postback, so the
    ''' footer link gets its confirm handler each time.
    ''' </summary>
    Private Sub EventList_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles EventList.ItemCreated
        If e.Item.ItemType = ListItemType.Footer Then
            ' Relies on the footer template holding a LinkButton with this ID; otherwise lb is
            ' Nothing.
            Dim lb As LinkButton = e.Item.FindControl("lnkDeleteSelected")
            ' If the user cancels the confirm dialog, the delete postback does not happen.
            lb.Attributes.Add("onclick", "return confirm('Are you sure ?')")
        End If
    End Sub

    ''' <summary>
    ''' Raised by the add control after it stores an event; reloading shows the new event in the
    ''' list and its day cell.
    ''' </summary>
    Private Sub AddEvent1_EventAdded() Handles AddEvent1.EventAdded
        GetData()
    End Sub

    ''' <summary>
    ''' Abandoning the session clears LoginType, so the next request to this page is redirected by
    ''' Page_Load.
    ''' </summary>
    Private Sub lnkLogout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkLogout.Click
        Session.Abandon()
        Response.Redirect("default.aspx")
    End Sub

#End Region


    ''' <summary>
    ''' Closes the connection when the delete handler opened it; connections used only by Fill are
    ''' already closed.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub
End Class
