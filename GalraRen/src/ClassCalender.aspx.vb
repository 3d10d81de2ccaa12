Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.configuration
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Shows a class page's events on a calendar and lets a logged-in teacher view, add and delete
''' them, and upload, download and delete files for the class. Page_Load takes the page ID from the
''' session into lblID. GetData then fills two datasets from it: DsEvents1 holds the selected day's
''' events for EventList, and DsAllEvents1 holds every event of the page for ECalender_DayRender.
''' Calendar, list and AddEvent1 handlers each end by calling GetData and Page.DataBind to refresh
''' both views. File bytes are stored under contents\teachers\classid\dirid on disk, with a matching
''' record kept through stored procedures, each run on its own short-lived connection.
''' </summary>
Public Class ClassCalender
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the reader from getTeacherCalenderDir while upload_files_Click reads the directory id;
    ''' closing it also closes its connection.
    ''' </summary>
    Protected dirDataReader As SqlDataReader
    ''' <summary>
    ''' Set by getFiles to an open reader over the files of one directory; whoever reads it must
    ''' close it to release the connection.
    ''' </summary>
    Protected resultFiles As SqlDataReader
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.DsEvents1 = New GalraRen.dsEvents
        Me.daEvents = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdDelEvent = New System.Data.SqlClient.SqlCommand
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.cmdInsEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdGetEvent = New System.Data.SqlClient.SqlCommand
        Me.cmdSetEvents = New System.Data.SqlClient.SqlCommand
        Me.DsAllEvents1 = New GalraRen.dsAllEvents
        Me.daAllEvents = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdAllEvents = New System.Data.SqlClient.SqlCommand
        CType(Me.DsEvents1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsAllEvents1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'DsEvents1
        '
        Me.DsEvents1.DataSetName = "dsEvents"
        Me.DsEvents1.Locale = New System.Globalization.CultureInfo("en-US")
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
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Online_galraren;persist security info=Fals" & _
        "e;user id=sa;workstation id=DEVBOX.example;packet size=4096"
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
        'DsAllEvents1
        '
        Me.DsAllEvents1.DataSetName = "dsAllEvents"
        Me.DsAllEvents1.Locale = New System.Globalization.CultureInfo("en-US")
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
        CType(Me.DsEvents1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsAllEvents1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' State 0 is Closed, so the designer's connection string is replaced by the "sConnection"
        ' app setting before any adapter opens SqlConn.
        If SqlConn.State = 0 Then
            SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Receives the selected day's rows from daEvents and feeds EventList; Tables(0) is assumed to
    ''' be the GetEvents table.
    ''' </summary>
    Protected WithEvents DsEvents1 As dsEvents
    Protected WithEvents daEvents As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdDelEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdInsEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdGetEvent As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Posts back with a day count since 1/1/2000 as its argument, which DayRender reuses for its
    ''' links.
    ''' </summary>
    Protected WithEvents ECalender As System.Web.UI.WebControls.Calendar
    Protected WithEvents EventList As System.Web.UI.WebControls.DataList
    Protected WithEvents lblID As System.Web.UI.WebControls.Label
    Protected WithEvents DsAllEvents1 As dsAllEvents
    Protected WithEvents daAllEvents As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdAllEvents As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents cmdSetEvents As System.Data.SqlClient.SqlCommand
    Protected WithEvents display_name1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents upload_files As System.Web.UI.WebControls.Button
    Protected WithEvents uploadedFile1 As System.Web.UI.HtmlControls.HtmlInputFile
    ''' <summary>
    ''' User control that adds an event for the PageID and EventDate set at the end of every
    ''' Page_Load, then raises EventAdded.
    ''' </summary>
    Protected WithEvents AddEvent1 As AddEvent


    Private Sub GetData()

        ' this sub will fech the notes of the selected PageID


        daEvents.SelectCommand.Parameters("@PageID").Value = CType(lblID.Text, Integer)
        ' The date goes in as a "year-month-day" string with no zero padding, so month 3, day 9
        ' becomes "...-3-9", and SQL Server converts it to the DateTime parameter.
        daEvents.SelectCommand.Parameters("@EventDate").Value = CInt(Me.ECalender.SelectedDate.Year).ToString + "-" + CInt(Me.ECalender.SelectedDate.Month).ToString + "-" + CInt(Me.ECalender.SelectedDate.Day).ToString
        daEvents.Fill(Me.DsEvents1)
        ' With no events for the day, a placeholder row with EventID -1 is added so the list still
        ' has a row; EventList_DataBinding sees the -1 and hides the list.
        If Me.DsEvents1.Tables(0).Rows.Count <= 0 Then
            Dim drArray(3) As Object
            drArray(0) = "-1" ' EventID
            drArray(1) = "-1" ' PageID
            drArray(2) = Date.Today.Date ' EventDate
            drArray(3) = "" ' Details
            Me.DsEvents1.Tables(0).Rows.Add(drArray)
        End If

        ' fill the table with events in all pages
        With Me.daAllEvents
            ' The calendar query ignores the date and returns every event of the page ordered by
            ' EventDate, so DayRender can mark any visible day.
            .SelectCommand.Parameters("@PageID").Value = CType(lblID.Text, Integer)
            .Fill(DsAllEvents1)

        End With




    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Redirect with True ends the request, so nothing below runs for a visitor without
        ' TeacherLoginID.
        If Session.IsNewSession OrElse Session("TeacherLoginID") Is Nothing Then
            Response.Redirect("../admins/Login.aspx", True)
        End If
        If SqlConn.State = 0 Then
            SqlConn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If
        If Not Me.Page.IsPostBack Then
            ' lblID keeps the page ID in view state across postbacks; every later query parses it
            ' back as an Integer, so a non-numeric session value fails here and in those parses.
            Me.lblID.Text = Me.Session.Item("ClassPageID").ToString
            Me.ECalender.VisibleDate = Now()
            Me.ECalender.SelectedDate = Now()
            GetData()

            Page.DataBind()


            ' File delete and download requests arrive only as query strings on a first
            ' (non-postback) load, after the calendar data has been bound.
            If Request.QueryString.Item("del_file") <> "" Then
                ' DeleteFile only runs the as_DelFile procedure; no file on disk is touched here.
                DeleteFile(CInt(Request.QueryString.Item("del_file")))
            End If
            If Request.QueryString.Item("down_file") <> "" Then
                DownloadFile(CInt(Request.QueryString.Item("down_file")))
                ' Ends the response so the page's HTML is not appended after the downloaded file
                ' bytes.
                Response.End()
            End If
        End If

        ' Runs on every request, postbacks included, so AddEvent1 always uses the current page and
        ' the calendar's selected date.
        AddEvent1.PageID = CType(lblID.Text, Integer)
        AddEvent1.EventDate = Me.ECalender.SelectedDate

    End Sub

    ''' <summary>
    ''' Looks up the file record by id and streams the stored file as an attachment.
    ''' </summary>
    Private Sub DownloadFile(ByVal id As Integer)
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand
        Dim idParam As SqlParameter
        Try
            myConnection = New SqlConnection
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_GetFile", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure
            idParam = New SqlParameter("@id", SqlDbType.Int)
            idParam.Value = id
            myCommand.Parameters.Add(idParam)
            myConnection.Open()
            ' CloseConnection makes closing the reader close myConnection too.
            Dim myDataReader As SqlDataReader = myCommand.ExecuteReader(CommandBehavior.CloseConnection)
            If myDataReader.Read() Then
                ' Rebuilds the same classid\dirid\actualname path that upload_file saved to; when
                ' no file exists at that path nothing is written.
                Dim filename As String = Server.MapPath("..") + "\contents\teachers\" & myDataReader.Item("classid") & "\" & myDataReader.Item("dirid") & "\" & myDataReader.Item("actualname")
                If File.Exists(filename) Then
                    Dim actualname As String = Path.GetFileName(filename)
                    Response.Clear()
                    Response.ContentType = "application/octet-stream"
                    Response.AddHeader("Content-Disposition", "attachment; filename=" + Chr(34) + actualname + Chr(34))
                    ' Headers are flushed before the body, so a later error can no longer change
                    ' the content type.
                    Response.Flush()
                    Response.WriteFile(filename)
                End If
            End If
            myDataReader.Close()
        Catch exc As Exception

            ' Any failure is written as text into the response instead of being thrown.
            Response.Write(exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the database record of a file through as_DelFile.
    ''' </summary>
    Private Sub DeleteFile(ByVal id As Integer)
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand
        Dim idParam As SqlParameter
        Try
            myConnection = New SqlConnection
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_DelFile", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure
            idParam = New SqlParameter("@id", SqlDbType.Int)
            idParam.Value = id
            myCommand.Parameters.Add(idParam)
            myConnection.Open()
            myCommand.ExecuteNonQuery()
            myConnection.Close()
        Catch exc As Exception

            Response.Write(exc.ToString)
        End Try
    End Sub

    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        ' Closes the shared SqlConn left open by the adapters or by EventList_ItemCommand.
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()

    End Sub

    Private Sub EventList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventList.SelectedIndexChanged

    End Sub

    Private Sub ECalender_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ECalender.SelectionChanged
        GetData()
        Page.DataBind()
    End Sub

    Private Sub ECalender_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles ECalender.VisibleMonthChanged
        ' Shifts the selected date by the number of months navigated, e.g. December to the next
        ' February gives 1*12 + 2 - 12 = 2, so the selection stays in the visible month.
        ECalender.SelectedDate = ECalender.SelectedDate.AddMonths((e.NewDate.Year - e.PreviousDate.Year) * 12 + e.NewDate.Month - e.PreviousDate.Month)
        GetData()
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Runs once per rendered day cell and adds up to two linked event excerpts plus a click
    ''' handler.
    ''' </summary>
    Private Sub ECalender_DayRender(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DayRenderEventArgs) Handles ECalender.DayRender
        ' If the page has no events at all, this reload and rebind runs again for each day
        ' rendered.
        If Me.DsAllEvents1.Tables.Count <= 0 OrElse Me.DsAllEvents1.Tables(0).Rows.Count <= 0 Then
            GetData()
            Page.DataBind()
        End If
        If Me.DsAllEvents1.Tables.Count > 0 AndAlso Me.DsAllEvents1.Tables(0).Rows.Count > 0 Then

            Dim rowEvent As DataRow
            Dim x As Integer = 0
            Dim dayevent As String = ""
            Dim bodyevent As String = ""

            For Each rowEvent In Me.DsAllEvents1.Tables(0).Rows
                ' Equals compares the full DateTime, so only events whose EventDate has no time
                ' part match the day.
                If e.Day.Date.Equals(CType(rowEvent("EventDate"), Date)) Then
                    ' Events with empty Details are skipped and do not count toward the two shown.
                    If rowEvent("Details").ToString.Length > 0 Then
                        bodyevent = CStr(rowEvent("Details"))
                        If bodyevent.Length > 20 Then
                            ' Excerpts are cut to 20 characters, e.g. a 35-character detail shows
                            ' its first 20.
                            bodyevent = bodyevent.Substring(0, 20)
                        End If
                        ' The second matching event (x = 1) carries a "More" marker; the loop
                        ' stops after two, so further events only show through that marker.
                        If x = 1 Then
                            Dim hyperlink As New WebControls.HyperLink

                            With hyperlink
                                If Trim(bodyevent) <> "" Then
                                    .Text = bodyevent + "<BR>...&nbsp;More &gt<BR>"
                                    ' The argument is the day count since 1/1/2000, the same form
                                    ' the Calendar uses for a day selection, so the link selects
                                    ' this day; for example, the 11th of January 2000 gives "10".
                                    .NavigateUrl = "javascript:__doPostBack('ECalender','" + (e.Day.Date.Subtract(CType("1/1/2000", Date))).Days.ToString() + "')"
                                    .CssClass = "navCalender"
                                End If
                            End With
                            e.Cell.Controls.Add(New LiteralControl("<BR>&nbsp;<b>·</b>"))
                            e.Cell.Controls.Add(hyperlink)
                        Else
                            Dim hyperlink As New WebControls.HyperLink

                            With hyperlink
                                If Trim(bodyevent) <> "" Then
                                    .Text = bodyevent
                                    .NavigateUrl = "javascript:__doPostBack('ECalender','" + (e.Day.Date.Subtract(CType("1/1/2000", Date))).Days.ToString() + "')"
                                    .CssClass = "navCalender"

                                End If
                            End With
                            e.Cell.Controls.Add(New LiteralControl("<BR>&nbsp;<b>·</b>"))
                            e.Cell.Controls.Add(hyperlink)
                        End If

                        x += 1
                        If x >= 2 Then Exit For
                    End If
                End If
            Next
            ' The whole cell also selects the day on click; this is only added when the page has
            ' any events.
            e.Cell.Attributes.Add("onclick", "javascript:__doPostBack('ECalender','" + (e.Day.Date.Subtract(CType("1/1/2000", Date))).Days.ToString() + "')")
        End If
    End Sub

    ''' <summary>
    ''' Deletes every checked event and reloads; the checkbox is expected at Controls(1) of each
    ''' item and carries the EventID in its ToolTip.
    ''' </summary>
    Private Sub EventList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles EventList.ItemCommand
        Dim i As System.Web.UI.WebControls.DataListItem
        If e.CommandName = "DeleteSelected" Then
            For Each i In Me.EventList.Items

                Dim chkDelete As WebControls.CheckBox = CType(i.Controls(1), WebControls.CheckBox)

                If chkDelete.Checked Then
                    Me.daEvents.DeleteCommand.Parameters("@EventID").Value = CType(chkDelete.ToolTip, Integer)
                    If Me.SqlConn.State = ConnectionState.Closed Then Me.SqlConn.Open()
                    Me.daEvents.DeleteCommand.ExecuteNonQuery()

                End If
            Next i

            GetData()
            Page.DataBind()
        End If
        If Me.SqlConn.State = ConnectionState.Open Then Me.SqlConn.Close()
    End Sub

    Private Sub EventList_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles EventList.DataBinding
        If DsEvents1.Tables.Count <= 0 AndAlso DsEvents1.Tables(0).Rows.Count <= 0 Then
            EventList.Visible = False
        Else
            ' Item(0) is EventID; the -1 placeholder from GetData makes this false and hides the
            ' list.
            If CType(DsEvents1.Tables(0).Rows(0).Item(0), Integer) > 0 Then
                EventList.Visible = True
            Else : EventList.Visible = False
            End If

        End If
    End Sub

    Private Sub EventList_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles EventList.ItemCreated
        ' Only plain Item rows get the confirm prompt; AlternatingItem rows are not matched, and
        ' each Item row must contain lnkDeleteSelected.
        If e.Item.ItemType = ListItemType.Item Then
            Dim lnkSubmit As WebControls.LinkButton = CType(e.Item.FindControl("lnkDeleteSelected"), WebControls.LinkButton)
            lnkSubmit.Attributes.Add("onclick", "return confirm('Are you sure ?')")
        End If
    End Sub

    Private Sub AddEvent1_EventAdded() Handles AddEvent1.EventAdded
        GetData()
        Page.DataBind()
    End Sub

    Private Sub upload_files_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upload_files.Click
        ' An empty posted file name means no file was chosen, so nothing is uploaded.
        If Me.uploadedFile1.PostedFile.FileName.ToString = "" Then
            Exit Sub

        Else
            dirDataReader = Me.getTeacherCalenderDir()
            ' Only the first directory row of type "teacherCalender" is used as the target
            ' directory.
            If dirDataReader.Read() Then
                Dim splitstr() As String
                Dim fileName As String = Me.uploadedFile1.PostedFile.FileName
                ' Splits on backslash (Chr 92) and keeps the last part, so a full client path such
                ' as C:\a\b.txt yields b.txt.
                splitstr = fileName.Split(Chr(92))
                upload_file(Me.display_name1.Text, Me.uploadedFile1.PostedFile, Integer.Parse(dirDataReader("id")), Integer.Parse(Session.Item("ClassPageID").ToString), splitstr(splitstr.Length - 1))

            End If
            ' Closing the reader also closes its connection, because it was opened with
            ' CloseConnection.
            dirDataReader.Close()

        End If
    End Sub

    ''' <summary>
    ''' Ensures the class and directory folders exist, saves the posted file there, and only on
    ''' success records it through save_file.
    ''' </summary>
    Private Sub upload_file(ByRef name As String, ByRef postedFile As System.Web.HttpPostedFile, ByRef dirid As Integer, ByRef classid As Integer, ByVal actualname As String)
        Dim targetFolder As String = Server.MapPath("..") & "\contents\teachers\"

        ' First make sure the class directory exist
        If Not Directory.Exists(targetFolder & classid.ToString) Then
            Directory.CreateDirectory(targetFolder & classid.ToString)
        End If

        ' Now make sure the file directory eists
        If Not Directory.Exists(targetFolder & classid.ToString & "\" & dirid.ToString) Then
            Directory.CreateDirectory(targetFolder & classid.ToString & "\" & dirid.ToString)
        End If


        targetFolder = targetFolder & classid.ToString & "\" & dirid.ToString & "\"

        If Not (postedFile Is Nothing) Then
            Dim strFileName As String
            Try
                strFileName = Path.GetFileName(postedFile.FileName)
                ' A name that add_files.IsServerExecutable flags is rejected with an encoded
                ' message, and nothing is saved or recorded.
                If add_files.IsServerExecutable(strFileName) Then
                    Response.Write("File type not allowed: " & Server.HtmlEncode(strFileName))
                    Exit Sub
                End If
                postedFile.SaveAs(targetFolder + strFileName)
                ' The record is written only after SaveAs succeeds; an exception skips it and is
                ' written to the response.
                save_file(name, dirid, classid, actualname)

            Catch Exc As Exception
                Response.Write(Exc.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Inserts the file record through as_InsertDocumentFile, using the display name, class,
    ''' directory and stored file name.
    ''' </summary>
    Private Sub save_file(ByRef filename As String, ByRef dirid As Integer, ByRef classid As Integer, ByVal actualname As String)
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand
        Dim dirParam As SqlParameter
        Dim filenameParam As SqlParameter
        Dim classidParam As SqlParameter
        Dim actualnameParam As SqlParameter

        Try
            myConnection = New SqlConnection
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            myCommand = New SqlCommand("as_InsertDocumentFile", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure
            filenameParam = New SqlParameter("@FileName", SqlDbType.VarChar, 255)
            ' An empty display name falls back to actualname; because the name is passed ByRef
            ' back up to display_name1.Text, the textbox then shows that name.
            If filename = "" Then filename = actualname
            filenameParam.Value = filename
            myCommand.Parameters.Add(filenameParam)
            classidParam = New SqlParameter("@ClassId", SqlDbType.Int)
            classidParam.Value = classid
            myCommand.Parameters.Add(classidParam)
            dirParam = New SqlParameter("@DirId", SqlDbType.Int)
            dirParam.Value = dirid
            myCommand.Parameters.Add(dirParam)
            actualnameParam = New SqlParameter("@ActualName", SqlDbType.VarChar, 255)
            actualnameParam.Value = actualname
            myCommand.Parameters.Add(actualnameParam)
            myConnection.Open()
            myCommand.ExecuteNonQuery()
            myConnection.Close()
        Catch exc As Exception

            Response.Write(exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an open reader over the "teacherCalender" directories; the caller must close it. On
    ''' an exception the error is written and the function returns Nothing.
    ''' </summary>
    Function getTeacherCalenderDir() As SqlDataReader

        Try
            Dim myConnection As SqlConnection
            Dim myCommand As SqlCommand
            Dim dirtypeParam As SqlParameter

            myConnection = New SqlConnection
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")

            myCommand = New SqlCommand("as_GetAllDirs", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            dirtypeParam = New SqlParameter("@DirType", SqlDbType.VarChar, 255)
            dirtypeParam.Value = "teacherCalender"
            myCommand.Parameters.Add(dirtypeParam)

            myConnection.Open()

            Dim myDataReader As SqlDataReader = myCommand.ExecuteReader(CommandBehavior.CloseConnection)

            Return myDataReader
        Catch exc As Exception
            Response.Write(exc.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Opens a reader over the files of the session's class in directory dirid and stores it in
    ''' resultFiles for the caller to read and close.
    ''' </summary>
    Sub getFiles(ByVal dirid As Integer)
        Try
            Dim myConnection As SqlConnection
            Dim myCommand As SqlCommand
            Dim dirParam As SqlParameter
            Dim classidParam As SqlParameter

            myConnection = New SqlConnection
            myConnection.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")

            myCommand = New SqlCommand("as_GetFiles", myConnection)
            myCommand.CommandType = CommandType.StoredProcedure

            classidParam = New SqlParameter("@ClassId", SqlDbType.Int)
            classidParam.Value = Integer.Parse(Session.Item("ClassPageID").ToString)
            dirParam = New SqlParameter("@DirId", SqlDbType.Int)
            dirParam.Value = dirid
            myCommand.Parameters.Add(classidParam)
            myCommand.Parameters.Add(dirParam)

            myConnection.Open()

            Me.resultFiles = myCommand.ExecuteReader(CommandBehavior.CloseConnection)

        Catch exc As Exception

            Response.Write(exc.ToString)
        End Try

    End Sub

End Class
