Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Scheduler admin page: a calendar shows up to two event titles per day, a list shows the selected
''' day's events with bulk delete, and the AddEvent1 control adds new events for the selected day.
''' </summary>
Public Class Schedulers_Default
    Inherits System.Web.UI.Page
    Protected WithEvents ECalender As System.Web.UI.WebControls.Calendar
    Protected WithEvents EventList As System.Web.UI.WebControls.DataList

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.daEvents = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdDelEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdInsEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdGetEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdSetEvents = New System.Data.SqlClient.SqlCommand
        Me.DsEvents1 = New GalraRen.dsEvents
        Me.daAllEvents = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdAllEvents = New System.Data.SqlClient.SqlCommand
        Me.DsAllEvents1 = New GalraRen.dsAllEvents
        Me.daViewPage = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdGetViewPage = New System.Data.SqlClient.SqlCommand
        CType(Me.DsEvents1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsAllEvents1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Online_galraren;persist security info=Fal" & _
        "se;user id=sa;workstation id=DEVBOX;packet size=4096"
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
    Protected WithEvents daEvents As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdGetEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdSetEvents As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents cmdDelEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents AddEvent1 As AddEvent
    Protected WithEvents cmdGetViewPage As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' The page id is kept as label text in view state; GetData and Page_Load parse it back to an
    ''' Integer on every use.
    ''' </summary>
    Protected WithEvents lblID As System.Web.UI.WebControls.Label
    Protected WithEvents cmdInsEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents daViewPage As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents DsEvents1 As GalraRen.dsEvents
    Protected WithEvents DsAllEvents1 As GalraRen.dsAllEvents
    Protected WithEvents daAllEvents As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdAllEvents As System.Data.SqlClient.SqlCommand

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' The connection string set in InitializeComponent is replaced by the sConnection app
        ' setting before any command runs.
        If SqlConn.State = ConnectionState.Closed Then
            SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If
    End Sub
    ''' <summary>
    ''' Fills DsEvents1 with the selected day's events from GetEvents, and DsAllEvents1 with every
    ''' event of the page ordered by date. Fill opens and closes the connection itself when it is
    ''' closed.
    ''' </summary>
    Private Sub GetData()
        daEvents.SelectCommand.Parameters("@PageID").Value = CType(lblID.Text, Integer)
        ' The date is sent as year-month-day text without zero padding and converted to DateTime
        ' for the parameter.
        daEvents.SelectCommand.Parameters("@EventDate").Value = ECalender.SelectedDate.Year & "-" & ECalender.SelectedDate.Month & "-" & ECalender.SelectedDate.Day
        daEvents.Fill(DsEvents1)
        ' When a day has no events, a placeholder row with EventID -1 is added in mapped column
        ' order, so the list still has a row to bind. EventList_DataBinding then hides the list
        ' because the first value is not above zero.
        If DsEvents1.Tables(0).Rows.Count <= 0 Then
            Dim arr(3) As Object
            arr(0) = "-1"
            arr(1) = "-1"
            arr(2) = Date.Today.Date
            arr(3) = ""
            DsEvents1.Tables(0).Rows.Add(arr)
        End If
        With daAllEvents
            .SelectCommand.Parameters("@PageID").Value = CType(lblID.Text, Integer)
            Call .Fill(DsAllEvents1)
        End With

    End Sub


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Access needs an existing session with LoginType "schedulers" and LoginID
        ' "scheduleadmin". Convert.ToString turns a missing session value into "", so Trim cannot
        ' fail on it, and Redirect with True ends the request.
        If (Session.IsNewSession) OrElse (Not ((Convert.ToString(Session("LoginType")).Trim = "schedulers") And (Convert.ToString(Session("LoginID")).Trim = "scheduleadmin"))) Then
            Response.Redirect("../admins/Login.aspx", True)
        Else
            If SqlConn.State = ConnectionState.Closed Then
                SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            End If

            If Not Page.IsPostBack Then
                ' The page id is fixed on the first request and then survives postbacks through
                ' the label.
                lblID.Text = "430"
                ECalender.VisibleDate = Date.Now
                ECalender.SelectedDate = Date.Now
                Call GetData()
                Call DataBind()
            End If
            ' This runs on every request, so the add control always targets the page and the day
            ' currently selected.
            Me.AddEvent1.PageID = CType(lblID.Text, Integer)
            Me.AddEvent1.EventDate = Me.ECalender.SelectedDate
        End If
    End Sub


    Private Sub EventList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EventList.SelectedIndexChanged

    End Sub

    Private Sub ECalender_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ECalender.SelectionChanged
        Call GetData()
        Call DataBind()
    End Sub

    Private Sub ECalender_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles ECalender.VisibleMonthChanged
        ' The selected date moves by the same number of months as the view. For example, going
        ' from month 12 to month 1 of the next year gives (1)*12 + 1 - 12 = 1 month forward.
        ECalender.SelectedDate = ECalender.SelectedDate.AddMonths((e.NewDate.Year - e.PreviousDate.Year) * 12 + e.NewDate.Month - e.PreviousDate.Month)
        Call GetData()
        Call DataBind()
    End Sub

    Private Sub ECalender_DayRender(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DayRenderEventArgs) Handles ECalender.DayRender
        ' DayRender runs once per day cell. If no events are loaded yet, both datasets are fetched
        ' and the page is rebound before that cell is drawn.
        If (DsAllEvents1.Tables.Count <= 0) OrElse (DsAllEvents1.Tables(0).Rows.Count <= 0) Then
            Call GetData()
            Call DataBind()
        End If
        If (DsAllEvents1.Tables.Count > 0) AndAlso (DsAllEvents1.Tables(0).Rows.Count > 0) Then
            Dim r As DataRow
            Dim i, j As Integer
            Dim sTitle, strEvents As String
            i = 0
            sTitle = Chr(32)
            strEvents = ""
            For Each r In DsAllEvents1.Tables(0).Rows
                ' The match compares the whole DateTime value, so an event is shown only when its
                ' stored EventDate equals the cell's day at midnight.
                If (E.Day.Date).Equals(CDate(r("EventDate"))) Then
                    If (r("Details").ToString.Length > 0) Then
                        sTitle = CType(r("Details"), String)
                        ' Titles are cut to 20 characters. Each cell shows at most two titles, and
                        ' the second one carries the "More" text.
                        If sTitle.Length > 20 Then
                            sTitle = sTitle.Substring(0, 20)
                        End If
                        If i = 1 Then
                            Dim lbCal As New HyperLink
                            With lbCal
                                If Trim(sTitle) <> "" Then
                                    .Text = sTitle & "<BR>...&nbsp;More &gt" & "<BR>"
                                    ' The postback argument is the day count from the base date,
                                    ' which the Calendar control reads as a day selection.
                                    ' Clicking the link therefore raises SelectionChanged for that
                                    ' day.
                                    .NavigateUrl = "javascript:__doPostBack('ECalender','" & (E.Day.Date.Subtract(CDate("1/1/2000"))).Days & "')"
                                    .CssClass = "navCalender"
                                End If
                            End With
                            E.Cell.Controls.Add(New LiteralControl("<BR>&nbsp;<b>·</b>"))
                            E.Cell.Controls.Add(lbCal)
                        Else
                            Dim lbCal As New HyperLink
                            With lbCal
                                If Trim(sTitle) <> "" Then
                                    .Text = sTitle
                                    .NavigateUrl = "javascript:__doPostBack('ECalender','" & (E.Day.Date.Subtract(CDate("1/1/2000"))).Days & "')"
                                    .CssClass = "navCalender"
                                End If
                            End With
                            E.Cell.Controls.Add(New LiteralControl("<BR>&nbsp;<b>·</b>"))
                            E.Cell.Controls.Add(lbCal)
                        End If
                        i = i + 1
                        If i >= 2 Then
                            Exit For
                        End If
                    End If
                End If
            Next
            ' The whole cell posts back the same day selection, not just its links.
            E.Cell.Attributes.Add("onclick", "javascript:__doPostBack('ECalender','" & (E.Day.Date.Subtract(CDate("1/1/2000"))).Days & "')")
        End If
    End Sub

    Private Sub EventList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles EventList.ItemCommand
        Dim chkSelected As CheckBox
        If e.CommandName = "DeleteSelected" Then

            ' Each item's second control is taken to be the checkbox, and its ToolTip holds the
            ' EventID to delete.
            For Each ri As DataListItem In EventList.Items
                chkSelected = CType(ri.Controls(1), CheckBox)
                If chkSelected.Checked Then
                    daEvents.DeleteCommand.Parameters("@EventID").Value = CType(chkSelected.ToolTip, Integer)
                    ' Each checked event is deleted in its own call. The connection may stay open
                    ' after the loop, and Page_Unload closes it.
                    If SqlConn.State = ConnectionState.Closed Then
                        SqlConn.Open()
                    End If
                    Call daEvents.DeleteCommand.ExecuteNonQuery()
                End If
            Next
            Call GetData()
            Call DataBind()
        End If

    End Sub

    Private Sub EventList_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles EventList.DataBinding
        If (DsEvents1.Tables.Count <= 0) And (DsEvents1.Tables(0).Rows.Count <= 0) Then
            EventList.Visible = False

        Else
            ' The list is shown only when the first row holds a real EventID; the -1 placeholder
            ' from GetData hides it.
            If CType(DsEvents1.Tables(0).Rows(0).Item(0), Integer) > 0 Then
                EventList.Visible = True
            Else
                EventList.Visible = False
            End If
        End If
    End Sub

    Private Sub EventList_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles EventList.ItemCreated
        If e.Item.ItemType = ListItemType.Footer Then
            ' The footer delete link asks for confirmation in the browser. Returning false from
            ' onclick cancels the postback.
            With CType(e.Item.FindControl("lnkDeleteSelected"), LinkButton)
                .Attributes.Add("onclick", "return confirm('Are you sure ?')")
            End With
        End If
    End Sub

    ''' <summary>
    ''' After the add control stores an event, both datasets are refetched so the calendar and the
    ''' list show it.
    ''' </summary>
    Private Sub AddEvent1_EventAdded() Handles AddEvent1.EventAdded
        GetData()
        Call DataBind()

    End Sub


    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        ' This closes a connection left open by the delete path; Fill leaves the connection as it
        ' found it.
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub
End Class
