Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The home pages, the content page main.aspx with its header and menu,
''' the hit counter and the tournament links. The home page tests share the collection of the admin
''' tools that change the home pages, so they do not run at the same time.</summary>
<Collection("home page settings")>
Public Class PublicPagesTests
    <Fact>
    Public Sub TheHomePagesShowTitleSloganAndTheFourNewestHomeNews()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim mark = Site.Unique("n")
        Dim longTitle = mark & " " & New String("x"c, 60)
        ' Five home items, newer than any other news; a newer church item and a newer disabled one.
        Dim items = {mark & " one", "home", mark & " two", "both", mark & " three", "home", longTitle, "home", mark & " five", "home", mark & " church", "church", mark & " off", "home"}
        Dim ids As New List(Of String)
        Try
            ' Seven items take their title and category from items in pairs and are dated
            ' 01/01/2100 to 01/07/2100 in list order. The year keeps them newer than any other
            ' news.
            For i = 0 To 6
                ids.Add(AdminNewsAndSloganTests.AddNews(admin, items(2 * i), "01/0" & (i + 1) & "/2100", items(2 * i + 1)))
            Next
            ' Disabling the newest item leaves it out of the list.
            admin.GetPage("admins/News.aspx?action=disable&id=" & ids(6))
            ' The root page, the one with ParentID -1, supplies the title and the h2 heading, read
            ' as two tab-separated columns.
            Dim root = Site.Sql("SELECT PageName, BodyHeading FROM as_Pages WHERE ParentID = -1").Trim().Split(ControlChars.Tab)
            For Each url In {"default.aspx", "Default1.aspx"}
                Dim page = New Site().GetPage(url)
                Assert.Contains("<title>" & root(0) & "</title>", page)
                Assert.Contains("<h2>" & root(1) & "</h2>", page)
                ' Collects the news titles in page order from their NewsDetailsHome links.
                Dim titles = Regex.Matches(page, "NewsDetailsHome\.aspx\?id=\d+&#39;\)""><a href='#'>([^<]*)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
                ' default.aspx cuts a long title to its first 48 characters plus three dots;
                ' Default1.aspx shows it whole.
                Dim cut = If(url = "default.aspx", longTitle.Substring(0, 48) & "...", longTitle)
                ' Traced: church is not a home item and off is disabled, so the four newest are
                ' five (01/05), the long title (01/04), three, and two, whose category is both.
                ' One, the oldest, drops out.
                Assert.Equal({mark & " five", cut, mark & " three", mark & " two"}, titles)
                ' ids(3) is the long title's id, so the cut title still links to its own details
                ' page.
                Assert.Contains("NewsDetailsHome.aspx?id=" & ids(3) & "&#39;", page)
            Next
        Finally
            ' Deletes every added item through the admin page, even after a failure.
            For Each id In ids
                admin.GetPage("admins/News.aspx?action=delete&id=" & id)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub Default1ShowsTheQuickLinksTheNewsPictureAndTheWelcomeText()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim mark = Site.Unique("q")
        ' The quick links are the children of page 29; the welcome texts have no page that writes them.
        Dim quickLinks = {NewPage(admin, "29", mark & " times"), NewPage(admin, "29", mark & " web", "www." & mark & ".example", "External")}
        admin.GetPage("admins/News.aspx")
        admin.Upload(Fields("btnTopPicUpdate", "Upload top picture"), Picture("TopPicture", "top.gif"))
        ' Emptying as_PageText first leaves the inserted row as the only welcome text the page can
        ' show.
        Site.Sql("DELETE FROM as_PageText; INSERT INTO as_PageText VALUES ('Father " & mark & "', 'Welcome to " & mark & ".')")
        Dim page As String
        Try
            ' Fetched inside Try so the quick-link pages are deleted even if the fetch throws; the
            ' assertions run on the captured HTML.
            page = New Site().GetPage("Default1.aspx")
        Finally
            Site.Sql("DELETE FROM as_Pages WHERE ID IN (" & String.Join(",", quickLinks) & ")")
        End Try
        ' Singleline lets the dot cross line breaks, and the lazy match stops at the first closing
        ' table tag.
        Dim quick = Regex.Match(page, "<table id=""QuickLinksTable"">.*?</table>", RegexOptions.Singleline).Value
        Assert.Contains("href='http://www.parish.example/main.aspx?Level=2&ID=" & quickLinks(0) & "' target='_self'>" & mark & " times</a>", quick)
        Assert.Contains("onclick=""javascript:window.open(&#39;http://www." & mark & ".example&#39;)""><a style='COLOR: #555737; FONT-SIZE: 12px' href='#'>" & mark & " web</a>", quick)
        Assert.Contains("<td id=""NewsImageTD""><img id=""NewsTop"" src="".\contents\images\10650top.gif""", page)
        Assert.Contains("<img id=""Image1"" src=""contents/images/47top.jpg""", page)
        Assert.Contains("<span id=""FatherNameSpan"">Father " & mark & "</span>", page)
        Assert.Contains("<span id=""WelcomeLbl"">Welcome to " & mark & ".</span>", page)
    End Sub

    <Fact>
    Public Sub TheMenuListsTheFixedSectionsWithTheirMenuChildren()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim mark = Site.Unique("m")
        ' Three menu pages and one that is no menu item; the third menu page hangs under a
        ' different parent.
        Dim made = {NewPage(admin, "28", mark & " life", menu:=True), NewPage(admin, "28", mark & " web", "www." & mark & ".example", "External", True),
                    NewPage(admin, "8153", mark & " prep", menu:=True), NewPage(admin, "28", mark & " hidden")}
        Dim menu As String
        Try
            ' Without Singleline the menu must sit on one line, and the greedy match runs to the
            ' last closing ul.
            menu = Regex.Match(New Site().GetPage("default.aspx"), "<ul id='nav'>.*</ul>").Value
        Finally
            Site.Sql("DELETE FROM as_Pages WHERE ID IN (" & String.Join(",", made) & ")")
        End Try
        ' Only link texts of capitals and spaces count as sections, so child links such as School
        ' Home and the pages made here are skipped.
        Dim sections = Regex.Matches(menu, "<li><a href='[^']*' target='[^']*'>([A-Z ]+)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
        ' Order matters, since Assert.Equal compares the sequences item by item.
        Assert.Equal({"CHURCH", "SCHOOL", "PREP", "BOOSTERS", "CALENDAR", "SPECIAL EVENTS", "CONTACT US"}, sections)
        ' A page without a URL of its own opens in main.aspx, one with a URL goes there; under PREP at Level 3.
        Assert.Contains("<a href='http://parish.example/main.aspx?Level=1&ID=" & made(0) & "' target='_self'>" & mark & " life</a>", menu)
        Assert.Contains("<a href='http://www." & mark & ".example' target='_blank'>" & mark & " web</a>", menu)
        Assert.Contains("<a href='http://parish.example/main.aspx?Level=3&ID=" & made(2) & "' target='_self'>" & mark & " prep</a>", menu)
        Assert.Contains("<a href='http://sms.parish.example/school/school.aspx' target='_self'>School Home</a>", menu)
        ' A page that is no menu item is not listed.
        Assert.DoesNotContain(mark & " hidden", menu)
    End Sub

    <Fact>
    Public Sub AContentPageShowsItsTextPicturesContactsLinksAndNavigation()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim name = Site.Unique("Youth")
        Dim parent = NewPage(admin, "28", name)
        Dim sibling = NewPage(admin, "28", name & " sib")
        Dim child = NewPage(admin, parent, name & " child")
        ' Updates the parent's name, heading and body, then uploads its two pictures and adds a
        ' contact and a link, all through the editor page fetched here.
        admin.GetPage("admins/MgrContent.aspx?Level=1&ID=" & parent)
        admin.Click("btnUpdate", Fields("txtPageName", name, "txtPageHeading", "Heading of " & name, "EWE1HTMLCONTENT", "<p>Body of " & name & "</p>"))
        admin.Upload(Fields("btnTopPicUpdate", "Upload"), Picture("TopPicture", "top.gif"))
        admin.Upload(Fields("btnRightPicUpdate", "Update", "txtImageDesc", "Youth hall"), Picture("RightPicture", "right.gif"))
        admin.Click("AddRelContact1$btnSave", Fields("AddRelContact1$txtHeading", "Youth leader", "AddRelContact1$txtInfo", "leader@parish.example"))
        admin.Click("AddRelLinks1$btnSave", Fields("AddRelLinks1$txtLinkText", "Youth camp", "AddRelLinks1$txtLinkAddress", "http://camp.example"))
        Dim browser As New Site()
        Dim page = browser.GetPage("main.aspx?ID=" & parent & "&Level=1")
        Assert.Contains("<span id=""lblPageHeading"">" & name & "</span>", page)
        Assert.Contains("<span id=""lblBodyHeading"">Heading of " & name & "</span>", page)
        Assert.Contains("<p>Body of " & name & "</p>", page)
        ' Uploaded pictures are named by the page id: the top picture of page ID p is
        ' contents\images\ptop.gif.
        Assert.Contains("<img id=""imgTop"" src="".\contents\images\" & parent & "top.gif""", page)
        Assert.Contains("<img id=""imgRight"" src="".\contents\images\" & parent & "right.gif""", page)
        Assert.Contains("<span id=""lblPicDesc"">Youth hall</span>", page)
        Assert.Contains("<h3>Youth leader</h3><p>leader@parish.example</p>", page)
        Assert.Contains("<a href='http://camp.example'>Youth camp</a>", page)
        ' The left navigation lists the section's pages with this one marked; a click opens another.
        Assert.Matches("class=""nav1linkon"" href=""[^""]*"">" & name & "</a>", page)
        ' Posting the sibling link's event target navigates like a click and lands on main.aspx
        ' for that sibling at Level 1.
        browser.Post(Fields("__EVENTTARGET", Target(page, name & " sib")))
        Assert.Equal("/main.aspx?Level=1&ID=" & sibling, browser.LastUrl)
        Assert.Contains("<span id=""lblPageHeading"">" & name & " sib</span>", browser.LastPage)

        ' At Level 2 the parent is marked; a page without pictures shows none.
        page = New Site().GetPage("main.aspx?ID=" & child & "&Level=2")
        Assert.Matches("class=""nav1linkon"" href=""[^""]*"">" & name & "</a>", page)
        Assert.DoesNotContain("id=""imgTop""", page)
        Assert.DoesNotContain("id=""lblPicDesc""", page)
    End Sub

    <Fact>
    Public Sub TheSecondNavigationListsTheChildPagesOfEachLevel()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim name = Site.Unique("Choir")
        Dim first = NewPage(admin, "28", name)
        ' Builds a chain of three levels, with a sibling beside the third page.
        Dim second = NewPage(admin, first, name & " kids")
        Dim third = NewPage(admin, second, name & " juniors")
        Dim sibling = NewPage(admin, second, name & " seniors")
        Dim browser As New Site()
        Dim page = browser.GetPage("main.aspx?ID=" & first & "&Level=1")
        Assert.Contains("<a href='main.aspx?Level=2&ID=" & second & "' class='nav3linkoff'>" & name & " kids</a>", page)
        ' Posting the first sub-page link goes to Level 2 with the first page's own ID.
        browser.Post(Fields("__EVENTTARGET", "DL_LinkPages$ctl00$lnkSubPage"))
        Assert.Equal("/main.aspx?Level=2&ID=" & first, browser.LastUrl)
        page = browser.GetPage("main.aspx?ID=" & second & "&Level=2")
        Assert.Contains("<a href='main.aspx?Level=3&ID=" & third & "' class='nav3linkoff'>" & name & " juniors</a>", page)
        ' At Level 3 the parent's children are listed, the requested one marked.
        page = browser.GetPage("main.aspx?ID=" & third & "&Level=3")
        ' The requested page is marked nav3linkon and followed by the arrow span; its sibling
        ' stays nav3linkoff.
        Assert.Contains("<a href='main.aspx?Level=3&ID=" & third & "' class='nav3linkon'>" & name & " juniors</a><span class=nav3linkarrow>", page)
        Assert.Contains("<a href='main.aspx?Level=3&ID=" & sibling & "' class='nav3linkoff'>" & name & " seniors</a>", page)
    End Sub

    <Fact>
    Public Sub TheHeaderShowsTheBulletinInTheChurchSectionAndTheSmsLoginElsewhere()
        Dim admin = LoginTests.LogIn("admin", "admin")
        ' The page sits two levels under a new child of page 28 and opens at Level 2. Its header
        ' links the bulletin and hides the alumni cell.
        Dim church = New Site().GetPage("main.aspx?ID=" & NewPage(admin, NewPage(admin, "28", Site.Unique("Music")), Site.Unique("Choir")) & "&Level=2")
        Assert.Contains("<a id=""ClientTopPageNew1_smslogin"" href=""http://www.thecatholicdirectory.com/directory.cfm?fuseaction=display_site_info&amp;siteid=58620"">WEEKLY&nbsp;BULLETIN</a>", church)
        Assert.Contains("<td id=""ClientTopPageNew1_AlumniTD"" style=""display:none;;"">", church)
        ' A page under page 3 shows the SMS login and links the alumni form instead.
        Dim school = New Site().GetPage("main.aspx?ID=" & NewPage(admin, "3", Site.Unique("Admissions")) & "&Level=1")
        Assert.Contains("<a id=""ClientTopPageNew1_smslogin"" href=""http://parish-sms.example"">SMS&nbsp;LOGIN</a>", school)
        Assert.Contains("<td id=""ClientTopPageNew1_AlumniTD""><a href=""AlumniForm.aspx"">", school)
    End Sub

    <Fact>
    Public Sub TheCounterShowsThePagesHits()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim page = NewPage(admin, "28", Site.Unique("Counted"))
        ' No page records a hit.
        Site.Sql("INSERT INTO as_BannerHits (Page_ID) VALUES (" & page & "), (" & page & "), (" & page & ")")
        ' Three inserted rows show as 00000003, the count padded to eight digits.
        Assert.Contains("Hit Counts for this page: 00000003", admin.GetPage("admins/MgrContent.aspx?Level=1&ID=" & page))
    End Sub

    <Fact>
    Public Sub TheTournamentEntryLinksReachTheScheduleAndTheCoachSignUp()
        Dim browser As New Site()
        Dim page = browser.GetPage("TournamentEntryPage.aspx")
        ' The hrefs are read from the page and followed as written, so the test checks where the
        ' links really lead.
        Dim schedule = Regex.Match(page, "id=""TournamentEntryPage1_Schedule"" href=""([^""]*)""").Groups(1).Value
        Dim signUp = Regex.Match(page, "id=""TournamentEntryPage1_CoachSignUp"" href=""([^""]*)""").Groups(1).Value
        Assert.Contains("id=""ViewSchedule1_ScheduleGrid""", browser.GetPage(schedule))
        Assert.Contains("<h1>Coach sign-up</h1>", browser.GetPage(signUp))
    End Sub
End Class
