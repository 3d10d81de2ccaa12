Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The events calendars: Schedulers/default.aspx (page 430) and Schedulers/RFCalendar.aspx (page 261).</summary>
Public Class SchedulerCalendarTests
    ''' <summary>
    ''' Posts the last page back as a click on the save button, with the event text in the message
    ''' box, and returns the resulting page. Site.Click adds the page's hidden fields, so the event
    ''' goes to the day chosen earlier in the session.
    ''' </summary>
    Private Shared Function AddEvent(browser As Site, details As String) As String
        Return browser.Click("AddEvent1$btnSave", New Dictionary(Of String, String) From {{"AddEvent1$txtEventMsg", details}})
    End Function

    ''' <summary>Checks the listed events with these details and clicks "Delete selected".</summary>
    Private Shared Function DeleteEvents(browser As Site, ParamArray details As String()) As String
        ' Each text is found in the last page as the checkbox whose span is followed by that text,
        ' and the checkbox is marked "on", so several events can be deleted in one post.
        Dim fields As New Dictionary(Of String, String)
        For Each d In details
            fields(Regex.Match(browser.LastPage, "name=""([^""]+)"" /></span>\s*" & d).Groups(1).Value) = "on"
        Next
        ' Inside the event list the postback call is written with &#39; quotes, unlike the
        ' calendar's plain quotes. ctl\d+ accepts whatever row index the list gives the link.
        fields("__EVENTTARGET") = Regex.Match(browser.LastPage, "__doPostBack\(&#39;(EventList\$ctl\d+\$lnkDeleteSelected)").Groups(1).Value
        Return browser.Post(fields)
    End Function

    ''' <summary>
    ''' Matches an event's text as a link in a day cell, ended by &lt;/a&gt; or &lt;BR&gt;. The
    ''' first test expects only the first two of a day's three events to match this.
    ''' </summary>
    Private Shared Function Preview(details As String) As String
        Return "class=""navCalender"" href=""[^""]*"">" & details & "(</a>|<BR>)"
    End Function

    ''' <summary>
    ''' Matches an event's entry in the list: a span with a numeric title around a checkbox,
    ''' followed by the text.
    ''' </summary>
    Private Shared Function Listed(details As String) As String
        Return "title=""\d+""><input[^>]*/></span>\s*" & details
    End Function

    <Fact>
    Public Sub TheSchedulerAddsEventsToAChosenDaySeesTwoPreviewsAndDeletesTheCheckedOnes()
        Dim browser = LoginTests.LogIn("scheduleadmin", "schedule")
        ' Random.Next excludes its upper bound, so the day is 1 to 28, and every month has such a
        ' day.
        Dim day = New Random().Next(1, 29)
        ' The argument is the number in the __doPostBack call of the link whose text is the chosen
        ' day. Posting it selects that day.
        browser.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "ECalender"},
            {"__EVENTARGUMENT", Regex.Match(browser.LastPage, "__doPostBack\('ECalender','(\d+)'\)"" style=""[^""]*"">" & day & "</a>").Groups(1).Value}})
        ' A details text of a single space is refused with a validation message.
        Assert.Contains("cannot be left empty", AddEvent(browser, " "))
        ' Each text is its prefix plus the first 8 hex digits of a new GUID, for example "A" and 8
        ' characters. These texts contain only letters and digits, so they can be placed in regex
        ' patterns unescaped.
        Dim first = Site.Unique("A"), second = Site.Unique("B"), third = Site.Unique("C")
        AddEvent(browser, first)
        AddEvent(browser, second)
        Dim page = AddEvent(browser, third)
        Assert.Matches(Preview(first), page)
        Assert.Matches(Preview(second), page)
        ' The third event is not previewed in the day cell, but it still appears in the list.
        Assert.DoesNotMatch(Preview(third), page)
        Assert.Matches(Listed(third), page)
        page = DeleteEvents(browser, first, third)
        Assert.DoesNotContain(first, page)
        Assert.DoesNotContain(third, page)
        ' The unchecked event survives the delete and is still previewed.
        Assert.Matches(Preview(second), page)
        Assert.DoesNotContain(second, DeleteEvents(browser, second))
    End Sub

    <Fact>
    Public Sub MovingFromDecemberToJanuaryLandsInJanuaryOfTheNextYear()
        Dim browser = LoginTests.LogIn("scheduleadmin", "schedule")
        ' The view starts at the current month. Each pass follows the "&gt;" (next) link's V
        ' argument, so the loop runs 13 minus the month times. In October that is 3 times: to
        ' November, to December, then to January.
        For i = Today.Month To 12
            browser.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "ECalender"},
                {"__EVENTARGUMENT", Regex.Match(browser.LastPage, "__doPostBack\('ECalender','(V\d+)'\)""[^>]*>&gt;</a>").Groups(1).Value}})
        Next
        Dim year = (Today.Year + 1).ToString()
        ' Either order of month name and year is accepted.
        Assert.Matches("January " & year & "|" & year & " January", browser.LastPage)
        Dim details = Site.Unique("N")
        Assert.Matches(Preview(details), AddEvent(browser, details))
        ' Removes the event again, so later runs start without it.
        DeleteEvents(browser, details)
    End Sub

    <Fact>
    Public Sub TheRFCalendarUserKeepsItsOwnCalendarAndLogsOut()
        Dim browser = LoginTests.LogIn("rfcadmin", "rfcalendar")
        Dim details = Site.Unique("R")
        Assert.Matches(Listed(details), AddEvent(browser, details))
        ' A separate scheduler login does not show the event, so the two calendars are kept apart.
        Assert.DoesNotContain(details, LoginTests.LogIn("scheduleadmin", "schedule").LastPage)
        Assert.DoesNotContain(details, DeleteEvents(browser, details))
        ' Deleting leaves the browser on the RFCalendar page.
        Assert.Equal("/Schedulers/RFCalendar.aspx", browser.LastUrl)
        browser.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkLogout"}})
        Assert.Equal("/admins/Login.aspx", browser.LastUrl)
        ' After logout the calendar redirects to login again, which shows the session has ended.
        browser.GetPage("Schedulers/RFCalendar.aspx")
        Assert.Equal("/admins/Login.aspx", browser.LastUrl)
    End Sub
End Class
