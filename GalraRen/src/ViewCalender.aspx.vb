Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Security.Cryptography
Imports System.IO
Imports System.Configuration
Imports System.Web.Mail
Imports FredCK.FCKeditorV2

''' <summary>
''' Admin page for one content page: it edits the page heading and top picture, lists links to
''' related child pages, and shows a calendar of that page's events with a list of the selected
''' day's events. Every handler that changes data then calls GetData and Page.DataBind to reload and
''' rebind the whole page. All queries share SqlConn: each handler opens it only if it is closed,
''' and Page_Unload closes it.
''' </summary>
Public Class ViewCalender
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daViewPage = New System.Data.SqlClient.SqlDataAdapter()
        Me.cmdGetViewPage = New System.Data.SqlClient.SqlCommand()
        Me.SqlConn = New System.Data.SqlClient.SqlConnection()
        Me.daChildPageLinks = New System.Data.SqlClient.SqlDataAdapter()
        Me.cmdGetChildPages = New System.Data.SqlClient.SqlCommand()
        Me.DsChildPageLinks1 = New dsChildPageLinks()
        Me.DsViewPage1 = New dsViewPage()
        Me.daEvents = New System.Data.SqlClient.SqlDataAdapter()
        Me.cmdDelEvent = New System.Data.SqlClient.SqlCommand()
        Me.cmdInsEvent = New System.Data.SqlClient.SqlCommand()
        Me.cmdGetEvent = New System.Data.SqlClient.SqlCommand()
        Me.cmdSetEvents = New System.Data.SqlClient.SqlCommand()
        Me.DsEvents1 = New dsEvents()
        Me.daAllEvents = New System.Data.SqlClient.SqlDataAdapter()
        Me.cmdAllEvents = New System.Data.SqlClient.SqlCommand()
        Me.DsAllEvents1 = New dsAllEvents()
        CType(Me.DsChildPageLinks1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsViewPage1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsEvents1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsAllEvents1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Online_galraren;persist security info=Fal" & _
        "se;user id=sa;workstation id=GALAXY;packet size=4096"
        '
        'daChildPageLinks
        '
        Me.daChildPageLinks.SelectCommand = Me.cmdGetChildPages
        Me.daChildPageLinks.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetChildPages", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID"), New System.Data.Common.DataColumnMapping("RightPicDesc", "RightPicDesc")})})
        '
        'cmdGetChildPages
        '
        Me.cmdGetChildPages.CommandText = "[GetChildPages]"
        Me.cmdGetChildPages.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetChildPages.Connection = Me.SqlConn
        Me.cmdGetChildPages.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetChildPages.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'DsChildPageLinks1
        '
        Me.DsChildPageLinks1.DataSetName = "dsChildPageLinks"
        Me.DsChildPageLinks1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsChildPageLinks1.Namespace = "http://www.tempuri.org/dsChildPageLinks.xsd"
        '
        'DsViewPage1
        '
        Me.DsViewPage1.DataSetName = "dsViewPage"
        Me.DsViewPage1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsViewPage1.Namespace = "http://www.tempuri.org/dsViewPage.xsd"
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
        Me.cmdAllEvents.CommandText = "SELECT EventID, PageID, EventDate, Details FROM as_Events where PageID=@PageID OR" & _
        "DER BY EventDate"
        Me.cmdAllEvents.Connection = Me.SqlConn
        Me.cmdAllEvents.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "PageID", System.Data.DataRowVersion.Current, Nothing))
        '
        'DsAllEvents1
        '
        Me.DsAllEvents1.DataSetName = "dsAllEvents"
        Me.DsAllEvents1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsAllEvents1.Namespace = "http://www.tempuri.org/dsAllEvents.xsd"
        CType(Me.DsChildPageLinks1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsViewPage1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsEvents1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsAllEvents1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Runs before Page_Load, so the adapters and commands exist when Load replaces the connection
    ''' string and when GetData fills the data sets.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Private Function"

    ''' <summary>
    ''' Loads every data set the page binds. It only does so when the query string has Level=1;
    ''' otherwise all data sets stay empty.
    ''' </summary>
    Private Sub GetData()

        ' The query string is read again on every call, postbacks included, so Level and ID must
        ' stay in the URL for the page to load any data.
        If CInt(Request("Level")) = 1 Then
            ' Walks up the ParentID chain from the requested page. ExecuteScalar returns Nothing
            ' when no row matches, which converts to 0 here.
            Dim myCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & CStr(CInt(Request("ID"))), SqlConn)
            ' ExecuteScalar returns an Object that is converted implicitly when assigned, so a
            ' ParentID of NULL anywhere on the walk cannot become an Integer.
            Dim iParentID As Integer
            ' Each step opens the connection only if it is closed, because another step or handler
            ' in the same request may already have opened it.
            If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
            iParentID = myCmd.ExecuteScalar
            ' In Calendar view the walk goes one level higher, so the child links come from the
            ' great-grandparent instead of the grandparent.
            If Not Request.Item("view") Is Nothing Then
                If Request.Item("view").ToString.Trim = "Calendar" Then
                    myCmd.CommandText = "Select ParentID from as_Pages where ID=" & CStr(iParentID)
                    If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                    iParentID = myCmd.ExecuteScalar
                End If
            End If
            ' This step always runs, so outside Calendar view the chain is page, parent,
            ' grandparent. For page 40 with parent 30 and grandparent 20, the links are the
            ' children of 20. In Calendar view, with 10 above 20, they are the children of 10.
            myCmd.CommandText = "Select ParentID from as_Pages where ID=" & CStr(iParentID)
            If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
            iParentID = myCmd.ExecuteScalar

            ' The value passed is the last ParentID found on the walk, not the requested page's
            ' own ID.
            daChildPageLinks.SelectCommand.Parameters("@PageID").Value = iParentID
            daChildPageLinks.Fill(DsChildPageLinks1)


            ' Page information comes from the query-string ID, while the event queries below use
            ' lblID, which carries the same ID across postbacks.
            daViewPage.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            daViewPage.Fill(DsViewPage1)

            ' The day's events depend on ECalender.SelectedDate, so every handler that moves the
            ' selection must call GetData again to refresh the list.
            daEvents.SelectCommand.Parameters("@PageID").Value = CInt(lblID.Text)
            ' The date is sent as an unpadded year-month-day string; month 3 and day 7 give "-3-7"
            ' after the year.
            daEvents.SelectCommand.Parameters("@EventDate").Value = ECalender.SelectedDate.Year & "-" & ECalender.SelectedDate.Month & "-" & ECalender.SelectedDate.Day
            daEvents.Fill(DsEvents1)

            Dim o() As Object
            ' Adds a placeholder row with EventID -1 when the day has no events.
            ' EventList_DataBinding checks that ID to hide the list, so it must stay at or below
            ' 0.
            If DsEvents1.Tables(0).Rows.Count <= 0 Then
                ' The four values follow the GetEvents column order: EventID, PageID, EventDate,
                ' Details.
                ReDim o(3)
                o(0) = "-1"
                o(1) = "-1"
                o(2) = Date.Today.Date
                o(3) = ""
                DsEvents1.Tables(0).Rows.Add(o)
            End If

            ' Loads every event of the page, whatever the date, sorted by EventDate.
            ' ECalender_DayRender reads these rows to mark days in the grid.
            With daAllEvents
                .SelectCommand.Parameters("@PageID").Value = CInt(lblID.Text)
                .Fill(DsAllEvents1)
            End With
        End If
    End Sub

#End Region


#Region "Page Events"

    ''' <summary>
    ''' Runs on every request. The first request sets up the ID and date and loads the data, while
    ''' postbacks rely on the handlers below to reload.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The appSettings "sConnection" value replaces the designer connection string, and it can
        ' only be changed while the connection is closed.
        If SqlConn.State = ConnectionState.Closed Then SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
        If Not Page.IsPostBack Then
            ' lblID keeps the page ID across postbacks; later code parses it with CInt, so a
            ' non-numeric ID throws.
            lblID.Text = Request("ID")
            ' Both dates start at the current moment, so the calendar opens on this month with
            ' today selected.
            ECalender.VisibleDate = System.DateTime.Now
            ECalender.SelectedDate = System.DateTime.Now
            GetData()
            Page.DataBind()
        End If
        ' The confirm prompt returns false when the user cancels, which stops the link's postback.
        lnkTopPicRemove.Attributes.Add("onclick", "return confirm('Are you sure ?')")
        ' Set on every request so the add-event control always uses the current selected date.
        AddEvent1.PageID = CInt(lblID.Text)
        ' On a postback Load runs before the calendar's change events, so this date can still be
        ' the previous selection until a later request.
        AddEvent1.EventDate = ECalender.SelectedDate
    End Sub

#Region "Text add"

    ''' <summary>
    ''' Saves the edited heading through parameters, then reloads so the page shows the stored
    ''' value. The scalar result of the update is not used.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim myCmd As New SqlClient.SqlCommand
        With myCmd
            ' In Calendar view only the heading changes and PageName is left as is.
            If Not Request.Item("view") Is Nothing AndAlso Request.Item("view").ToString.Trim = "Calendar" Then
                .CommandText = "Update as_Pages set BodyHeading=@PageName where(ID=@PageID)"
            Else
                .CommandText = "Update as_Pages set PageName=@PageName,BodyHeading=@PageName where(ID=@PageID)"
            End If
            .Parameters.Add("@PageName", Trim(txtPageName.Text))
            ' CInt here means a non-numeric lblID throws before the update runs.
            .Parameters.Add("@PageID", CInt(lblID.Text))
            .CommandType = CommandType.Text
            .Connection = SqlConn
            If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
            .ExecuteScalar()
            GetData()
            Page.DataBind()
        End With
    End Sub

#End Region

#Region "ECalender"

    Private Sub EventList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventList.SelectedIndexChanged


    End Sub

    ''' <summary>
    ''' A new day was picked, so the event list for that day is queried and bound again.
    ''' </summary>
    Private Sub ECalender_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ECalender.SelectionChanged
        GetData()
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Fires when the user moves to another month with the calendar's navigation, and it changes
    ''' the selection along with the view.
    ''' </summary>
    Private Sub ECalender_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles ECalender.VisibleMonthChanged
        ' Moves the selected date by the month difference so the event list follows the shown
        ' month. Going from month 3 to month 4 adds one; AddMonths moves day 31 to the last day of
        ' a shorter month.
        ECalender.SelectedDate = ECalender.SelectedDate.AddMonths((e.NewDate.Year - e.PreviousDate.Year) * 12 + e.NewDate.Month - e.PreviousDate.Month)
        GetData()
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Adds up to two event links under the day number. The links come from DsAllEvents1, which
    ''' GetData fills only when Level=1.
    ''' </summary>
    Private Sub ECalender_DayRender(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DayRenderEventArgs) Handles ECalender.DayRender
        ' DayRender runs for each day cell. If no events are loaded yet, the data is loaded here
        ' before rendering.
        If DsAllEvents1.Tables.Count <= 0 OrElse DsAllEvents1.Tables(0).Rows.Count <= 0 Then
            ' The check happens per cell, so for a page that has no events the reload and rebind
            ' run again for every cell of the month grid.
            GetData()
            Page.DataBind()
        End If

        If DsAllEvents1.Tables.Count > 0 Then
            If DsAllEvents1.Tables(0).Rows.Count > 0 Then
                ' m counts the events already shown in this cell, and k holds the current event's
                ' text.
                Dim m As Integer = 0
                Dim o As String = ""
                Dim k As String = ""
                Dim p As DataRow
                For Each p In DsAllEvents1.Tables(0).Rows
                    ' DateTime.Equals compares the time as well, so only events stored at midnight
                    ' show on their day.
                    If e.Day.Date.Equals(CDate(p("EventDate"))) Then

                        ' Events with empty Details are skipped and do not count toward the two
                        ' shown per day.
                        If p("Details").ToString.Length > 0 Then
                            ' The text is cut to 20 characters, so a 25-character detail shows
                            ' only its first 20.
                            k = p("Details")
                            If k.Length > 20 Then
                                k = k.Substring(0, 20)
                            End If

                            ' The second visible event gets a "More" suffix, and the loop stops
                            ' after it, so a cell never lists more than two.
                            If m = 1 Then
                                ' The link and its bullet are added even when k is blank after
                                ' trimming. In that case the link has no text and no URL.
                                Dim aLink As New HyperLink
                                With aLink
                                    If Trim(k) <> "" Then
                                        .Text = k & "<BR>...&nbsp;More &gt<BR>"
                                        ' The postback argument is the day count from the base
                                        ' date, the format the Calendar uses for day selection.
                                        ' The day after the base date posts "1".
                                        .NavigateUrl = "javascript:__doPostBack('ECalender','" & CStr(CInt(e.Day.Date.Subtract(CDate("1/1/2000")).Days)) & "')"
                                        ' navCalender is the style class shared by every event
                                        ' link in the grid.
                                        .CssClass = "navCalender"
                                    End If
                                End With
                                ' Each event is put on a new line after a bold middle dot.
                                e.Cell.Controls.Add(New LiteralControl("<BR>" & "&nbsp;" & "<b>·</b>"))
                                e.Cell.Controls.Add(aLink)
                            Else
                                ' The first event of the day shows its cut text alone, with no
                                ' "More" marker.
                                Dim sLink As New HyperLink
                                With sLink
                                    If Trim(k) <> "" Then
                                        .Text = k
                                        ' This links to the same day-selection postback as the
                                        ' second link, so clicking either one selects the day.
                                        .NavigateUrl = "javascript:__doPostBack('ECalender','" & (CInt(e.Day.Date.Subtract(CDate("1/1/2000")).Days)) & "')"
                                        .CssClass = "navCalender"
                                    End If
                                End With
                                e.Cell.Controls.Add(New LiteralControl("<BR>" & "&nbsp;" & "<b>·</b>"))

                                e.Cell.Controls.Add(sLink)
                            End If
                            ' Only events with non-empty Details increase the count, which ends
                            ' the loop after the second shown event.
                            m += 1
                            If m >= 2 Then Exit For
                        End If

                    End If
                Next p
                ' Makes the whole cell select its day, but only when the page has at least one
                ' event.
                e.Cell.Attributes.Add("onclick", "javascript:__doPostBack('ECalender','" & CInt(e.Day.Date.Subtract(CDate("1/1/2000")).Days) & "')")
            End If
        End If
    End Sub

#End Region

#Region "Event calender"

    ''' <summary>
    ''' Deletes every checked event in the list one by one, then reloads. With nothing checked, it
    ''' only reloads.
    ''' </summary>
    Private Sub EventList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles EventList.ItemCommand
        If e.CommandName = "DeleteSelected" Then
            Dim cb As CheckBox
            Dim dli As DataListItem
            For Each dli In EventList.Items
                ' Assumes the item template has the checkbox as its second control, with the
                ' EventID in its ToolTip.
                cb = dli.Controls(1)
                If cb.Checked Then
                    ' CInt throws on a ToolTip that is not numeric, and this stops any deletes
                    ' that were still to come.
                    daEvents.DeleteCommand.Parameters("@EventID").Value = CInt(cb.ToolTip)
                    If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                    ' Each delete is sent straight to the database with the delete command,
                    ' without going through the data set.
                    daEvents.DeleteCommand.ExecuteNonQuery()
                End If
            Next
            ' The reload uses the same selected date, so the list then shows what is left for that
            ' day.
            GetData()
            Page.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Hides or shows the list before binding, based on the first row of the day's events.
    ''' </summary>
    Private Sub EventList_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles EventList.DataBinding
        If DsEvents1.Tables.Count <= 0 OrElse DsEvents1.Tables(0).Rows.Count <= 0 Then
            EventList.Visible = False
        Else
            ' The first column is EventID; the -1 placeholder from GetData keeps the list hidden.
            If CInt(DsEvents1.Tables(0).Rows(0).Item(0)) > 0 Then
                EventList.Visible = True
            Else
                EventList.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The test matches only ListItemType.Item, so alternating items do not get the confirm prompt
    ''' added here.
    ''' </summary>
    Private Sub EventList_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles EventList.ItemCreated
        If e.Item.ItemType = ListItemType.Item Then
            ' The item template must contain a control with this ID, or the Attributes call fails
            ' on Nothing.
            Dim lnkEvent As LinkButton = e.Item.FindControl("lnkDeleteSelected")
            lnkEvent.Attributes.Add("onclick", "return confirm('Are you sure ?')")
        End If
    End Sub

#End Region

#Region "TopPicture"

    ''' <summary>
    ''' Clears the page's TopPicture in the database when one is set. The image file on disk is not
    ''' touched here.
    ''' </summary>
    Private Sub lnkTopPicRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTopPicRemove.Click
        Dim myCmd As New SqlClient.SqlCommand
        Dim myTopPicture As String
        With myCmd
            .CommandText = "Select TopPicture from as_Pages where ID=" & CStr(CInt(Trim(lblID.Text)))
            .CommandType = CommandType.Text
            .Connection = SqlConn
            If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
            ' The stored value is assigned to a String, so a NULL column cannot be converted and
            ' the Length check never runs.
            myTopPicture = .ExecuteScalar
            ' An empty value means no picture is stored, and then only the reload below happens.
            If myTopPicture.Length > 0 Then
                Try
                    myTopPicture = myTopPicture.Substring(1)
                Catch ex As Exception

                End Try
                .CommandText = "Update as_Pages Set TopPicture='' where ID=" & CStr(CInt(Trim(lblID.Text)))
                .CommandType = CommandType.Text
                .Connection = SqlConn
                If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                .ExecuteNonQuery()
            End If
        End With
        GetData()
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Saves an uploaded top picture under a name based on the page ID, records its path, and
    ''' reloads. With no file chosen it only reloads.
    ''' </summary>
    Private Sub btnTopPicUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTopPicUpdate.Click
        Dim PostedFileTopPic As HttpPostedFile = Me.TopPicture.PostedFile
        Dim myCmd As New SqlClient.SqlCommand
        Dim myTopPicture As String

        ' FileName is empty when the form was sent without a chosen file.
        If PostedFileTopPic.FileName <> String.Empty Then
            Dim Extension As String = Trim(PostedFileTopPic.ContentType.ToLower)
            ' The upload must pass both the browser-reported content type and the file-name
            ' extension check.
            Select Case Extension
                Case "image/gif", "image/pjpg", "image/jpeg", "image/pjpeg", "image/jpg"
                    Try
                        ' GetExtension keeps the leading dot, which is the form IsImageExtension
                        ' checks and the saved file name uses.
                        myTopPicture = System.IO.Path.GetExtension(PostedFileTopPic.FileName)
                        If IsImageExtension(myTopPicture) Then
                            ' Page 12 with ".jpg" is saved as "\contents\images\12top.jpg" under
                            ' the folder above admin, which overwrites any earlier upload with the
                            ' same extension.
                            myTopPicture = "\contents\images\" & CStr(CInt(Trim(lblID.Text))) & "top" & myTopPicture
                            ' The path from MapPath("..") is joined to the relative name, so the
                            ' file is saved outside the folder that serves this page.
                            PostedFileTopPic.SaveAs(Server.MapPath("..") & myTopPicture)

                            With myCmd
                                .CommandText = "Update as_Pages Set TopPicture=@TopPicture where ID=" & CStr(CInt(Trim(lblID.Text)))
                                ' Stored with a leading "." as ".\contents\images\12top.jpg";
                                ' imgTop_PreRender depends on that prefix.
                                .Parameters.Add("@TopPicture", "." & myTopPicture)
                                .CommandType = CommandType.Text
                                .Connection = SqlConn
                                If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                                .ExecuteNonQuery()
                            End With
                        End If
                    Catch ex As Exception
                        ' On failure the error text is written to the page and the database is not
                        ' updated.
                        Response.Write(ex.ToString)
                    End Try
                ' A content type that is not listed is ignored without a message, and the page
                ' only reloads.
                Case Else
            End Select
        End If
        GetData()
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Accepts only the GIF and JPEG extensions listed. Nothing, an empty string or any other
    ''' extension returns False.
    ''' </summary>
    Private Function IsImageExtension(ByVal sExtension As String) As Boolean
        If sExtension Is Nothing Then Return False
        ' Matching ignores case and surrounding spaces.
        Select Case sExtension.Trim.ToLowerInvariant
            Case ".gif", ".jpg", ".jpeg", ".jpe", ".jfif", ".pjpeg", ".pjp"
                Return True
            Case Else
                Return False
        End Select
    End Function

#End Region

    'Start of Top Picture 

    Private Sub imgTop_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgTop.PreRender
        ' sender is the bound top image. Its ImageUrl is rewritten just before rendering, after
        ' data binding has set the stored path.
        Dim myImage As System.Web.UI.WebControls.Image
        myImage = CType(sender, System.Web.UI.WebControls.Image)
        If myImage.ImageUrl.Length > 0 Then
            ' Drops the leading ".\" and adds "..\", so ".\contents\images\12top.jpg" becomes
            ' "..\contents\images\12top.jpg", relative to the admin folder.
            myImage.ImageUrl = myImage.ImageUrl.Substring(2)
            myImage.ImageUrl = "..\" & myImage.ImageUrl
        Else
            ' A page with no stored picture shows a placeholder image from the same images folder.
            myImage.ImageUrl = "..\contents\images\noimage.jpg"
        End If
    End Sub

    ''' <summary>
    ''' The add-event control raises this after it saves an event, so the calendar marks and the
    ''' day's list are reloaded.
    ''' </summary>
    Private Sub AddEvent1_EventAdded() Handles AddEvent1.EventAdded
        GetData()
        Page.DataBind()
    End Sub

#End Region

#Region "Child Pages"

    Private Sub dlChildPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dlChildPages.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Each item's CommandArgument holds a page ID, which opens MgrContent.aspx for that page.
    ''' </summary>
    Private Sub dlChildPages_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles dlChildPages.ItemCommand
        ' Passing True ends the response, so nothing after the redirect runs.
        Response.Redirect("MgrContent.aspx?ID=" & e.CommandArgument.ToString, True)
    End Sub

#End Region


    ''' <summary>
    ''' Closes the shared connection left open by whichever handlers ran during this request.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub
End Class
