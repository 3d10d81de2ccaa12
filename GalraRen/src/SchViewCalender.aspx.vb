Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Shows one content page, its related page links and an event calendar for the page ID in the
''' query string, and lets the user rename the page, set or remove its top picture and delete
''' events. On the first request Page_Load sets the ID label and calendar date and calls GetData,
''' which fills four datasets; Page.DataBind then pushes them into the controls. Every postback
''' handler writes to the database first and then runs GetData and Page.DataBind again. DayRender
''' draws up to two event snippets per day from the all-events dataset and makes each day post back
''' as a calendar day selection. All commands share SqlConn: each method opens it only when closed
''' and closes it when done, and Page_Unload closes anything left open.
''' </summary>
Public Class SchViewCalender
    Inherits System.Web.UI.Page
    Protected WithEvents daViewPage As System.Data.SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Holds the new title that btnUpdate_Click writes to the page row.
    ''' </summary>
    Protected WithEvents txtPageName As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Carries the page ID across postbacks; it is set from the query string on the first request,
    ''' and all event queries and picture updates read it instead of the query string.
    ''' </summary>
    Protected WithEvents lblID As System.Web.UI.WebControls.Label
    Protected WithEvents rfvPageName As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents dlChildPages As System.Web.UI.WebControls.DataList
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents daChildPageLinks As System.Data.SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Filled by GetData with the pages under an ancestor of this page, for the dlChildPages links.
    ''' </summary>
    Protected WithEvents DsChildPageLinks1 As dsChildPageLinks
    Protected WithEvents DsViewPage1 As dsViewPage
    Protected WithEvents imgTop As System.Web.UI.WebControls.Image
    Protected WithEvents lnkTopPicRemove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnTopPicUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents TopPicture As System.Web.UI.HtmlControls.HtmlInputFile
    ''' <summary>
    ''' Its SelectedDate drives which day's events GetData loads into DsEvents1, and DayRender
    ''' decorates its cells.
    ''' </summary>
    Protected WithEvents ECalender As System.Web.UI.WebControls.Calendar
    Protected WithEvents EventList As System.Web.UI.WebControls.DataList
    Protected WithEvents daEvents As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdGetEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdInsEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdSetEvents As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdDelEvent As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Events of the page on the calendar's selected day only; when there are none, GetData adds a
    ''' placeholder row with ID -1.
    ''' </summary>
    Protected WithEvents DsEvents1 As dsEvents
    Protected WithEvents daAllEvents As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdAllEvents As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Every event of the page ordered by date, read by ECalender_DayRender to mark each day cell.
    ''' </summary>
    Protected WithEvents DsAllEvents1 As dsAllEvents
    ''' <summary>
    ''' Its designer connection string is replaced in Page_Load with the "sConnection" app setting
    ''' before any query runs.
    ''' </summary>
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents cmdGetViewPage As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdGetChildPages As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' User control that adds an event; Page_Load hands it the page ID and selected date, and its
    ''' EventAdded event triggers a reload.
    ''' </summary>
    Protected WithEvents AddEvent1 As AddEvent

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daViewPage = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdGetViewPage = New System.Data.SqlClient.SqlCommand
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.daChildPageLinks = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdGetChildPages = New System.Data.SqlClient.SqlCommand
        Me.DsChildPageLinks1 = New dsChildPageLinks
        Me.DsViewPage1 = New dsViewPage
        Me.daEvents = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdDelEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdInsEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdGetEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdSetEvents = New System.Data.SqlClient.SqlCommand
        Me.DsEvents1 = New dsEvents
        Me.daAllEvents = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdAllEvents = New System.Data.SqlClient.SqlCommand
        Me.DsAllEvents1 = New dsAllEvents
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
        "se;user id=sa;workstation id=devhost.example;packet size=4096"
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

#End Region

    ''' <summary>
    ''' Builds the adapters, commands and datasets before Load, so every handler below can use them.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Loads every dataset the page binds, but only when the query string has Level=1; other values
    ''' skip the loading and only close the connection.
    ''' </summary>
    Private Sub GetData()
        If CType(Request("Level"), Integer) = 1 Then

            'Get the parent ID of the page ID
            Dim cmd As New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer), SqlConn)
            ' Walks up the page tree by ParentID: one step here, one more for the Calendar view,
            ' then one final step. For page 40 with parent 30, grandparent 20 and
            ' great-grandparent 10, links come from page 20 normally and from page 10 in the
            ' Calendar view.
            Dim CatID As Integer
            If SqlConn.State = ConnectionState.Closed Then
                SqlConn.Open()
            End If
            'This Integer represents the parent ID of the View Page parent ID
            CatID = CType(cmd.ExecuteScalar, Integer)
            'Checks if this is the EventCalender View Page ?
            If Not Request("view") Is Nothing AndAlso Request("view").ToString.Trim = "Calendar" Then
                'This gets the parent id of the Caegory ID of the View Page if it is EventCalender
                'In short, if it is a Calendar we have to view Child pages for that
                'parent of the Category's parent not for the Category ID
                cmd.CommandText = "Select ParentID from as_Pages where ID=" & CatID
                If SqlConn.State = ConnectionState.Closed Then
                    SqlConn.Open()
                End If
                'Just to make sure that the new CatID is, the parent of the Category's parent
                CatID = CType(cmd.ExecuteScalar, Integer)
            End If
            cmd.CommandText = "Select ParentID from as_Pages where ID=" & CatID
            If SqlConn.State = ConnectionState.Closed Then
                SqlConn.Open()
            End If
            ' ExecuteScalar returns Nothing when no row matches, which converts to 0 here.
            CatID = cmd.ExecuteScalar 'Get the parent id of the page ID
            daChildPageLinks.SelectCommand.Parameters("@PageID").Value = CatID
            daChildPageLinks.Fill(DsChildPageLinks1)

            ' Page details come from the query string ID, while the event queries below use lblID.
            daViewPage.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daViewPage.Fill(DsViewPage1)

            'Fill the Events Datagrid
            daEvents.SelectCommand.Parameters("@PageID").Value = CType(lblID.Text, Integer)
            ' Passes the selected date as year-month-day text with no zero padding, so month 3,
            ' day 5 ends in "-3-5", with no time part.
            With daEvents.SelectCommand.Parameters("@EventDate")
                .Value = CStr(ECalender.SelectedDate.Year) & "-" & CStr(ECalender.SelectedDate.Month) & "-" & CStr(ECalender.SelectedDate.Day)
            End With
            daEvents.Fill(DsEvents1)

            ' When the day has no events, a placeholder row with EventID -1 and today's date is
            ' added so the list has a row to bind; EventList_DataBinding hides the list when it
            ' sees that -1.
            If DsEvents1.Tables(0).Rows.Count <= 0 Then
                Dim arr(3) As Object
                arr(0) = "-1"
                arr(1) = "-1"
                arr(2) = Date.Today.Date
                arr(3) = ""
                DsEvents1.Tables(0).Rows.Add(arr)
            End If

            ' Loads every event of the page, not just the selected day, for ECalender_DayRender.
            With daAllEvents
                .SelectCommand.Parameters("@PageID").Value = CType(lblID.Text, Integer)
                .Fill(DsAllEvents1)
            End With

        End If
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ConnectionString can only be changed while the connection is closed, so the configured
        ' value is applied only then.
        If SqlConn.State = ConnectionState.Closed Then
            SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If

        ' On the first request only, the ID and today's date are set up before loading; postbacks
        ' rely on view state and reload only in their handlers.
        If Not Page.IsPostBack Then
            lblID.Text = Request("ID")
            ECalender.VisibleDate = Date.Now
            ECalender.SelectedDate = Date.Now
            GetData()
            Page.DataBind()
        End If
        'Asks a Confirm Box when a deletion is to be done (Not an auto postback)
        lnkTopPicRemove.Attributes.Add("onclick", "return confirm('Are you sure ?')")

        ' Load runs before control events, so on a postback these values are the ID and date as
        ' they stood in the previous response.
        AddEvent1.PageID = CType(lblID.Text, Integer)
        AddEvent1.EventDate = ECalender.SelectedDate
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Renames the page from txtPageName. In the Calendar view only BodyHeading changes; otherwise
    ''' PageName and BodyHeading both get the trimmed text. It then reloads and rebinds.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim cmd As New SqlClient.SqlCommand
        With cmd
            If Not Request("view") Is Nothing AndAlso Request("view").ToString.Trim = "Calendar" Then
                .CommandText = "Update as_Pages set BodyHeading=@PageName where(ID=@PageID)"
            Else
                .CommandText = "Update as_Pages set PageName=@PageName,BodyHeading=@PageName where(ID=@PageID)"
            End If

            .Parameters.Add("@PageName", Trim(txtPageName.Text))
            .Parameters.Add("@PageID", CType(lblID.Text, Integer))
            .CommandType = CommandType.Text
            .Connection = SqlConn
            If SqlConn.State = ConnectionState.Closed Then
                SqlConn.Open()
            End If
            ' Runs the UPDATE through ExecuteScalar; nothing returned is used.
            .ExecuteScalar()
            GetData()
            Page.DataBind()
        End With
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub

    Private Sub EventList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventList.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' After a day is picked, reloads that day's events and rebinds.
    ''' </summary>
    Private Sub ECalender_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ECalender.SelectionChanged
        GetData()
        Page.DataBind()
    End Sub

    Private Sub ECalender_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles ECalender.VisibleMonthChanged
        ' Moves the selected date by as many months as the view moved. From month 11 of one year
        ' to month 2 of the next gives 1*12 + 2 - 11 = 3 months. AddMonths clamps the day, so day
        ' 31 moved into a 30-day month becomes day 30.
        ECalender.SelectedDate = ECalender.SelectedDate.AddMonths((e.NewDate.Year - e.PreviousDate.Year) * 12 + e.NewDate.Month - e.PreviousDate.Month)
        GetData()
        Page.DataBind()
    End Sub


    ''' <summary>
    ''' Called for each day cell as the calendar renders. If no all-events rows are loaded for this
    ''' request, it runs GetData and DataBind before marking the cell.
    ''' </summary>
    Private Sub ECalender_DayRender(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DayRenderEventArgs) Handles ECalender.DayRender

        '^^^^^^Check whether event details are fetched for clicking to this page.^^^^^^^
        If DsAllEvents1.Tables.Count <= 0 OrElse DsAllEvents1.Tables(0).Rows.Count <= 0 Then
            GetData()
            Page.DataBind()
        End If

        Dim i As Integer
        Dim row As DataRow


        'remember  that a.Date = b.Date + DateSpan(How many days ?)
        'b.Date should be creater than a.Date
        If DsAllEvents1.Tables.Count > 0 AndAlso DsAllEvents1.Tables(0).Rows.Count > 0 Then
            Dim link As System.Web.UI.WebControls.HyperLink
            Dim ts As System.TimeSpan
            Dim len As Integer
            Dim strShort As String
            Dim strLong As String
            i = 0
            strShort = ""
            strLong = ""
            For Each row In DsAllEvents1.Tables(0).Rows
                ' Date.Equals compares the full value, so only events whose stored EventDate has
                ' no time part match a day cell.
                If e.Day.Date.Equals(CType(row("EventDate"), Date)) Then
                    ' Events with empty Details are skipped and do not count toward the
                    ' two-per-day limit.
                    If row("Details").ToString.Length > 0 Then
                        'If the Details is more than 20 characters
                        strLong = row("Details")
                        ' Cuts long details to the first 20 characters; a 35-character text shows
                        ' only its first 20.
                        If strLong.Length > 20 Then
                            strShort = strLong.Substring(0, 20)
                        Else
                            strShort = strLong
                        End If
                        'Case i=1; the 2nd item in details
                        If i = 1 Then
                            'Link
                            Dim link1 As New System.Web.UI.WebControls.HyperLink()
                            With link1
                                If Not Trim(strShort) = "" Then
                                    ' The second shown event gets a "More" suffix to show that the
                                    ' day may hold further events. When the details are only
                                    ' spaces, the link gets no text or target but is still added.
                                    .Text = strShort & "<BR>...&nbsp;More &gt<BR>"
                                    'Clicking event works with datelist, so the number of
                                    'days since 1/1/2000 is used as reference
                                    ts = e.Day.Date.Subtract(CType("1/1/2000", Date))
                                    len = ts.Days
                                    .NavigateUrl = "javascript:__doPostBack('ECalender','" & len & "')"
                                    .CssClass = "navCalender"
                                End If
                            End With
                            ' A line break and a bold character go before each link so entries
                            ' stack inside the cell.
                            e.Cell.Controls.Add(New LiteralControl("<BR>&nbsp;<b>" & ChrW(&HB7) & "</b>"))
                            e.Cell.Controls.Add(link1)
                        Else
                            'Case i<>1
                            Dim link1 As New System.Web.UI.WebControls.HyperLink()
                            With link1
                                If Not Trim(strShort) = "" Then
                                    .Text = strShort
                                    ts = e.Day.Date.Subtract(CType("1/1/2000", Date))
                                    len = ts.Days
                                    .NavigateUrl = "javascript:__doPostBack('ECalender','" & len & "')"
                                    .CssClass = "navCalender"
                                End If
                            End With
                            e.Cell.Controls.Add(New LiteralControl("<BR>&nbsp;<b>" & ChrW(&HB7) & "</b>"))
                            e.Cell.Controls.Add(link1)
                        End If

                        i += 1 'incrementing event count
                        ' Stops after two shown events, so a cell never holds more than two
                        ' entries.
                        If i >= 2 Then
                            Exit For
                        End If
                    End If
                End If
            Next
            ' Makes the whole cell select its day with the same day-count argument. This is only
            ' added when the page has at least one event, so with no events the cells keep the
            ' calendar's default click behavior.
            e.Cell.Attributes.Add("onclick", "javascript:__doPostBack('ECalender','" & _
                                                                      e.Day.Date.Subtract( _
                                                                      CType("1/1/2000", Date)).Days & "')")
        End If
    End Sub
    ''' <summary>
    ''' Handles the footer's DeleteSelected command by deleting every checked event through
    ''' DelEvents, then reloading. Each item's second control is taken as its checkbox, and that
    ''' checkbox's ToolTip must hold the EventID, so the item template has to keep that layout.
    ''' </summary>
    Private Sub EventList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles EventList.ItemCommand
        If e.CommandName = "DeleteSelected" Then
            Dim cb As System.Web.UI.WebControls.CheckBox
            Dim dgItem As System.Web.UI.WebControls.DataListItem
            ' iterate each item in the listview control
            For Each dgItem In EventList.Items
                ' set a reference to the check box       
                cb = CType(dgItem.Controls(1), System.Web.UI.WebControls.CheckBox)
                ' check to see whether it has been checked
                If cb.Checked Then
                    'Delete
                    daEvents.DeleteCommand.Parameters("@EventID").Value = CType(cb.ToolTip, Integer)
                    If SqlConn.State = ConnectionState.Closed Then
                        SqlConn.Open()
                    End If
                    daEvents.DeleteCommand.ExecuteNonQuery()
                End If
            Next
            GetData()
            Page.DataBind()
        End If
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Shows the list only when the first row's first column is above 0. The -1 placeholder from
    ''' GetData hides it, while a real event ID such as 7 shows it.
    ''' </summary>
    Private Sub EventList_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles EventList.DataBinding
        'Avoid the datagrid getting filled if there is no rows
        If DsEvents1.Tables.Count <= 0 OrElse DsEvents1.Tables(0).Rows.Count <= 0 Then
            EventList.Visible = False
        ElseIf CType(DsEvents1.Tables(0).Rows(0)(0), Integer) > 0 Then
            EventList.Visible = True
        Else
            EventList.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Only the footer holds lnkDeleteSelected; the confirm returns false on Cancel, which stops
    ''' the delete postback.
    ''' </summary>
    Private Sub EventList_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles EventList.ItemCreated
        If e.Item.ItemType = ListItemType.Footer Then
            Dim lbtnDelete As LinkButton
            lbtnDelete = CType(e.Item.FindControl("lnkDeleteSelected"), LinkButton)
            'Asks a Confirm Box when a deletion is to be done (Not an auto postback)
            lbtnDelete.Attributes.Add("onclick", "return confirm('Are you sure ?')")
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored top picture path and, only when one is set, clears the column to an empty
    ''' string; an empty path leaves the row as it is. The image file on disk is not deleted.
    ''' </summary>
    Private Sub lnkTopPicRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTopPicRemove.Click
        Dim cmd As New SqlClient.SqlCommand
        Dim TopPic As String

        With cmd
            .CommandText = "Select TopPicture from as_Pages where ID=" & CStr(CInt(Trim(lblID.Text)))
            .CommandType = CommandType.Text
            .Connection = SqlConn
            If SqlConn.State = ConnectionState.Closed Then
                SqlConn.Open()
            End If

            ' CInt on the label keeps only an integer in the concatenated query text.
            TopPic = CStr(.ExecuteScalar)

            If TopPic.Length > 0 Then
                Try
                    'Remove '.' from the filepath on the database
                    TopPic = TopPic.Substring(1) 'Remove '.' in the database field
                Catch ex As Exception

                End Try
                .CommandText = "Update as_Pages Set TopPicture='' where ID=" & CStr(CInt(Trim(lblID.Text)))
                .CommandType = CommandType.Text
                .Connection = SqlConn
                If SqlConn.State = ConnectionState.Closed Then
                    SqlConn.Open()
                End If
                .ExecuteNonQuery()
            End If


        End With
        GetData()
        Page.DataBind()
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Saves an uploaded GIF or JPEG as the page's top picture. Both the reported content type and
    ''' the file extension must match the lists below, or nothing is saved. The saved file's
    ''' relative path is then written to the page row.
    ''' </summary>
    Private Sub btnTopPicUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTopPicUpdate.Click
        Dim cmd As New SqlClient.SqlCommand
        Dim Filename As String
        Dim hpf As System.Web.HttpPostedFile

        hpf = TopPicture.PostedFile
        '------Check whether a file is chosen.-----
        If Not hpf.FileName = "" Then
            Dim strType As String
            strType = Trim(hpf.ContentType.ToLower())
            '-----Check the correct content type. i.e. image which is  gif or jpg.------
            If strType = "image/gif" OrElse strType = "image/pjpg" OrElse strType = "image/jpeg" OrElse strType = "image/pjpeg" OrElse strType = "image/jpg" Then
                Try
                    'Here, lblID is the ID of the page.
                    Filename = System.IO.Path.GetExtension(hpf.FileName)
                    Dim strExt As String = Filename.ToLower()
                    If strExt = ".gif" OrElse strExt = ".jpg" OrElse strExt = ".jpeg" Then
                        'In order not to overwrite file images of different pages.
                        Filename = "\contents\images\" & CStr(CInt(Trim(lblID.Text))) & "top" & Filename
                        ' MapPath("..") is the parent of this page's folder, so images land in
                        ' contents\images one level up.
                        hpf.SaveAs(Server.MapPath("..") & Filename)
                        'Update the URL of the file in the database.
                        With cmd
                            .CommandText = "Update as_Pages Set TopPicture=@TopPicture where ID=" & CStr(CInt(Trim(lblID.Text)))
                            ' Stored with a leading "." so imgTop_PreRender can strip ".\" and
                            ' rebuild the relative URL.
                            .Parameters.Add("@TopPicture", "." & Filename)

                            .CommandType = CommandType.Text
                            .Connection = SqlConn
                            If SqlConn.State = ConnectionState.Closed Then
                                SqlConn.Open()
                            End If
                            .ExecuteNonQuery()
                        End With
                    End If
                Catch ex As Exception
                    ' Any failure while saving or updating is written into the response instead of
                    ' being thrown.
                    Response.Write(ex.ToString)
                End Try
            End If
        End If


        hpf = Nothing
        GetData()
        Page.DataBind()
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If

    End Sub

    ''' <summary>
    ''' Turns the bound path into a URL relative to this page. ".\contents\images\12top.JPG" loses
    ''' its first two characters and gains "..\", giving "..\contents\images\12top.JPG". An empty
    ''' path shows the noimage picture instead.
    ''' </summary>
    Private Sub imgTop_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgTop.PreRender
        Dim myImg As System.Web.UI.WebControls.Image
        myImg = CType(sender, Image)
        If myImg.ImageUrl.Length > 0 Then
            myImg.ImageUrl = myImg.ImageUrl.Substring(2)
            myImg.ImageUrl = "..\" & myImg.ImageUrl
        Else
            myImg.ImageUrl = "..\contents\images\noimage.jpg"
        End If
    End Sub

    ''' <summary>
    ''' Raised by the AddEvent control after it stores an event; reloading makes the new event
    ''' appear in the list and calendar.
    ''' </summary>
    Private Sub AddEvent1_EventAdded() Handles AddEvent1.EventAdded
        GetData()
        Page.DataBind()
    End Sub

    Private Sub dlChildPages_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dlChildPages.SelectedIndexChanged


    End Sub

    Private Sub dlChildPages_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles dlChildPages.ItemCommand

        ' Any command from a child link opens the content manager for the ID in the command
        ' argument; passing True ends the response, so nothing after this line runs.
        Response.Redirect(("MgrContent.aspx?ID=" & e.CommandArgument.ToString), True)

    End Sub

    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        ' Final close for any path that left the connection open, such as an exception thrown
        ' after Open.
        If SqlConn.State = ConnectionState.Open Then
            SqlConn.Close()
        End If
    End Sub
End Class
