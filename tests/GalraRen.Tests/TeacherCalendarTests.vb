Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Teachers/ClassCalender.aspx: the class's events calendar and its calendar files.</summary>
Public Class TeacherCalendarTests
    ''' <summary>
    ''' Clicks the save button with the event text filled in and returns the page. The day is the
    ''' one selected earlier through Navigate.
    ''' </summary>
    Private Shared Function AddEvent(browser As Site, details As String) As String
        Return browser.Click("AddEvent1$btnSave", New Dictionary(Of String, String) From {{"AddEvent1$txtEventMsg", details}})
    End Function

    ''' <summary>
    ''' Unlike the scheduler test's pattern, this one does not require &lt;/a&gt; or &lt;BR&gt;
    ''' after the text.
    ''' </summary>
    Private Shared Function Preview(details As String) As String
        Return "class=""navCalender"" href=""[^""]*"">" & details
    End Function

    ''' <summary>
    ''' Posts the calendar's ECalender event, with the argument captured by group 1 of the pattern
    ''' in the last page. If nothing matches, the argument is posted empty.
    ''' </summary>
    Private Shared Sub Navigate(browser As Site, argumentPattern As String)
        browser.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "ECalender"},
            {"__EVENTARGUMENT", Regex.Match(browser.LastPage, argumentPattern).Groups(1).Value}})
    End Sub

    <Fact>
    Public Sub ATeacherAddsEventsToAChosenDaySeesTheirPreviewsAndDeletesTheCheckedOne()
        ' A fresh teacher whose class has no events, so the previews seen below can only be the
        ' ones this test adds.
        Dim browser = TeacherFilesTests.NewTeacher()
        browser.GetPage("Teachers/ClassCalender.aspx")
        ' Days 15 to 21 appear once in a month's view.
        Navigate(browser, "__doPostBack\('ECalender','(\d+)'\)"" style=""[^""]*"">" & New Random().Next(15, 22) & "</a>")
        Dim first = Site.Unique("A"), second = Site.Unique("B")
        AddEvent(browser, first)
        Dim page = AddEvent(browser, second)
        Assert.Matches(Preview(first), page)
        Assert.Matches(Preview(second), page)
        ' Only the first event's checkbox is found, by the text after its span.
        Dim check = Regex.Match(page, "name=""([^""]+)"" /></span>\s*" & first).Groups(1).Value
        ' Only the checkbox and the delete link's target are set. Site.Post supplies the hidden
        ' fields.
        page = browser.Post(New Dictionary(Of String, String) From {{check, "on"},
            {"__EVENTTARGET", Regex.Match(page, "__doPostBack\(&#39;(EventList\$ctl\d+\$lnkDeleteSelected)").Groups(1).Value}})
        Assert.DoesNotContain(first, page)
        Assert.Matches(Preview(second), page)
        ' The second event remains in the list as well as in the preview.
        Assert.Matches("</span>\s*" & second, page)
    End Sub

    <Fact>
    Public Sub MovingFromDecemberToJanuaryAddsEventsInTheNextYear()
        Dim browser = TeacherFilesTests.NewTeacher()
        browser.GetPage("Teachers/ClassCalender.aspx")
        ' Runs 13 minus the current month times, passing through December into January.
        For i = Today.Month To 12
            Navigate(browser, "__doPostBack\('ECalender','(V\d+)'\)""[^>]*>&gt;</a>")
        Next
        Dim year = (Today.Year + 1).ToString()
        Assert.Matches("January " & year & "|" & year & " January", browser.LastPage)
        Dim details = Site.Unique("N")
        ' The event added in the January view is previewed there.
        Assert.Matches(Preview(details), AddEvent(browser, details))
    End Sub

    <Fact>
    Public Sub ATeacherUploadsACalendarFileDownloadsAndDeletesIt()
        Dim browser = TeacherFilesTests.NewTeacher()
        browser.GetPage("Teachers/ClassCalender.aspx")
        Dim name = Site.Unique("Schedule")
        ' display_name1 names the file, and upload_files acts as the clicked button. Site.Upload
        ' sends the .txt file as application/octet-stream and sends the page's other file inputs
        ' empty.
        Dim page = browser.Upload(New Dictionary(Of String, String) From {{"display_name1", name}, {"upload_files", "Upload"}},
            {Tuple.Create("uploadedFile1", "schedule.txt", Encoding.UTF8.GetBytes("December schedule"))})
        ' The id comes from the download link whose text is the display name. It is empty if that
        ' link is missing.
        Dim id = TeacherFilesTests.FileId(page, name)
        ' down_file returns the file's bytes as the response body.
        Assert.Equal("December schedule", browser.GetPage("Teachers/ClassCalender.aspx?down_file=" & id))
        ' After del_file the listing no longer shows the name.
        Assert.DoesNotContain(name, browser.GetPage("Teachers/ClassCalender.aspx?del_file=" & id))
    End Sub
End Class
