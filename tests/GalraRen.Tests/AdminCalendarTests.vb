Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The calendar page editors admins/ViewCalender.aspx and SchViewCalender.aspx, on the
''' seeded calendar page 4301.</summary>
Public Class AdminCalendarTests
    ''' <summary>
    ''' Counts whole days from 1 Jan 2000, which is the day number the calendar's postbacks use. For
    ''' example, 15 Jan 2001 gives 366 + 14 = "380".
    ''' </summary>
    Private Shared Function Days(day As Date) As String
        Return (day.Date - New Date(2000, 1, 1)).Days.ToString()
    End Function

    ''' <summary>The name of the check box of the listed event with these details.</summary>
    Private Shared Function Box(page As String, details As String) As String
        ' Captures the check box name only when the escaped details text directly follows the box
        ' markup. With no match, Groups(1).Value is the empty string, which the Assert.Empty
        ' checks rely on.
        Return Regex.Match(page, "name=""(EventList\$ctl\d+\$chkEvent)"" /></span>" & Regex.Escape(details)).Groups(1).Value
    End Function

    ''' <summary>Whether the calendar's cell of that day shows the event.</summary>
    Private Shared Function InCell(page As String, day As Date, details As String) As Boolean
        ' The calendar markup encodes apostrophes as &#39;, so the search string builds the day's
        ' postback call in that form, then looks for the details as that link's text.
        Return page.Contains("&#39;ECalender&#39;,&#39;" & Days(day) & "&#39;)"">" & details & "</a>")
    End Function

    <Fact>
    Public Sub TheAdminAddsEventsToTheChosenDayAcrossMonthsAndDeletesTheCheckedOnes()
        Dim admin = LoginTests.LogIn("admin", "admin")
        ' Every event detail starts with this mark, so the Finally block can remove the test's
        ' events with a LIKE prefix whether or not the asserts pass.
        Dim mark = Site.Unique("ev")
        Try
            ' A calendar page opens in the calendar editor.
            admin.GetPage("admins/MgrContent.aspx?Level=1&ID=4301")
            ' LastUrl shows the redirect MgrContent made, so this asserts that page 4301 was sent
            ' to the calendar editor with Level and ID kept.
            Assert.Equal("/admins/ViewCalender.aspx?Level=1&View=Calendar&ID=4301", admin.LastUrl)
            ' The current heading is read from the page, so every later post can send txtPageName
            ' with an unchanged value.
            Dim heading = Regex.Match(admin.LastPage, "value=""([^""]*)"" name=""txtPageName""").Groups(1).Value
            ' addEvent posts the details to the add-event control and returns the page the server
            ' sends back, so each call's result can be searched with Box and InCell.
            Dim addEvent = Function(details As String) admin.Click("AddEvent1$btnSave", Fields("AddEvent1$txtEventMsg", details, "txtPageName", heading))
            Dim page = addEvent(mark & " today")
            Assert.NotEmpty(Box(page, mark & " today"))

            ' Onward to the next January: the selected day moves along with the month shown.
            Dim later = Date.Today
            Do
                ' The last V-prefixed postback argument on the page is taken as the next-month
                ' link and posted.
                Dim onward = Regex.Matches(page, "__doPostBack\('ECalender','(V\d+)'\)").Cast(Of Match)().Last().Groups(1).Value
                page = admin.Post(Fields("__EVENTTARGET", "ECalender", "__EVENTARGUMENT", onward, "txtPageName", heading))
                later = later.AddMonths(1)
            Loop Until later.Month = 1
            page = addEvent(mark & " later")
            Assert.True(InCell(page, later, mark & " later"))

            ' Picks 20 January, or 21 January when later is already the 20th, so chosen is always
            ' a different day from later in the same month.
            Dim chosen = New Date(later.Year, 1, If(later.Day = 20, 21, 20))
            admin.Post(Fields("__EVENTTARGET", "ECalender", "__EVENTARGUMENT", Days(chosen), "txtPageName", heading))
            page = addEvent(mark & " chosen")
            Assert.True(InCell(page, chosen, mark & " chosen"))
            ' The list holds only the selected day's events, so the later event has no check box
            ' once chosen is selected.
            Assert.Empty(Box(page, mark & " later"))

            ' Only chosen's check box is posted as "on", so only that event is deleted. The next
            ' assert confirms that later's event stays on its day.
            page = admin.Post(Fields("__EVENTTARGET", Target(page, "Delete selected"), Box(page, mark & " chosen"), "on", "txtPageName", heading))
            Assert.DoesNotContain(mark & " chosen", page)
            Assert.True(InCell(page, later, mark & " later"))
        Finally
            ' Deletes every event whose details start with the mark, even if an assert above
            ' failed.
            Site.Sql("DELETE FROM as_Events WHERE Details LIKE '" & mark & "%'")
        End Try
    End Sub

    <Fact>
    Public Sub TheSchedulersEditorRenamesTheHeadingChangesTheTopPictureAndDeletesCheckedEvents()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim mark = Site.Unique("se")
        ' The scheduler editor is opened by its own URL, not reached through a redirect from
        ' MgrContent.
        Dim url = "admins/SchViewCalender.aspx?ID=4301&Level=1&view=Calendar"
        admin.GetPage(url)
        Dim heading = "Events " & mark
        ' btnUpdate saves the new heading. The page is fetched again to show that the name was
        ' stored, not just echoed back by the postback.
        admin.Click("btnUpdate", Fields("txtPageName", heading))
        Dim page = admin.GetPage(url)
        Assert.Contains("value=""" & heading & """", page)

        ' A GIF is taken; a PNG is not.
        page = admin.Upload(Fields("btnTopPicUpdate", "Upload", "txtPageName", heading), Picture("TopPicture", "top.gif"))
        ' The saved picture is named after the page ID, so page 4301 with a GIF gets 4301top.gif
        ' under contents\images.
        Assert.Contains("id=""imgTop"" src=""..\contents\images\4301top.gif""", page)
        page = admin.Upload(Fields("btnTopPicUpdate", "Upload", "txtPageName", heading), Picture("TopPicture", "top.png"))
        ' After the PNG upload the image still points at 4301top.gif, which shows that the PNG was
        ' not taken.
        Assert.Contains("id=""imgTop"" src=""..\contents\images\4301top.gif""", page)
        page = admin.Post(Fields("__EVENTTARGET", "lnkTopPicRemove", "txtPageName", heading))
        ' Removing the top picture makes the page fall back to noimage.jpg.
        Assert.Contains("id=""imgTop"" src=""..\contents\images\noimage.jpg""", page)

        Try
            admin.Click("AddEvent1$btnSave", Fields("AddEvent1$txtEventMsg", mark & " one", "txtPageName", heading))
            page = admin.Click("AddEvent1$btnSave", Fields("AddEvent1$txtEventMsg", mark & " two", "txtPageName", heading))
            ' Both events are on the selected day, and only the box of the first one is checked.
            ' The asserts that follow expect "one" to be gone and "two" to be still listed.
            page = admin.Post(Fields("__EVENTTARGET", Target(page, "Delete selected"), Box(page, mark & " one"), "on", "txtPageName", heading))
            Assert.DoesNotContain(mark & " one", page)
            Assert.NotEmpty(Box(page, mark & " two"))
        Finally
            Site.Sql("DELETE FROM as_Events WHERE Details LIKE '" & mark & "%'")
        End Try
    End Sub
End Class
