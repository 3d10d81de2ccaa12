Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>G01, G02, G04, G10: the home pages, the content page main.aspx with its header and menu,
''' the hit counter and the tournament links. The home page tests share the collection of the admin
''' tools that change the home pages, so they do not run at the same time.</summary>
<Collection("home page settings")>
Public Class PublicPagesTests
    Private Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>A new page under the given parent, made as the link managers make one; returns its ID.</summary>
    Private Shared Function NewPage(name As String, parentId As String, Optional more As String = "") As String
        Return Site.Sql("INSERT INTO as_Pages (PageName, Body, BodyHeading, TopPicture, RightPicture, RightPicDesc, ParentID, ColumnOrder) VALUES ('" &
                        name & "', '<p>Body of " & name & "</p>', 'Heading of " & name & "', " & If(more = "", "'', '', NULL", more) & ", " & parentId & ", 1); SELECT LAST_INSERT_ID()").Trim()
    End Function

    <Fact>
    Public Sub TheHomePagesShowTitleSloganAndTheFourNewestHomeNews()
        Dim mark = Unique("n")
        Dim longTitle = mark & " " & New String("x"c, 60)
        ' Five home items, newer than any other news; a newer church item and a newer disabled one.
        Site.Sql("INSERT INTO as_News (Date, Title, Source, Summary, Details, Status, Type) VALUES " &
                 "('2100-01-01', '" & mark & " one', '', '', '', 1, 'home'), ('2100-01-02', '" & mark & " two', '', '', '', 1, 'both'), " &
                 "('2100-01-03', '" & mark & " three', '', '', '', 1, 'home'), ('2100-01-04', '" & longTitle & "', '', '', '', 1, 'home'), " &
                 "('2100-01-05', '" & mark & " five', '', '', '', 1, 'home'), ('2100-01-06', '" & mark & " church', '', '', '', 1, 'church'), " &
                 "('2100-01-07', '" & mark & " off', '', '', '', 0, 'home')")
        Try
            Dim root = Site.Sql("SELECT PageName, BodyHeading FROM as_Pages WHERE ParentID = -1").Trim().Split(ControlChars.Tab)
            Dim longId = Site.Sql("SELECT ID FROM as_News WHERE Title = '" & longTitle & "'").Trim()
            For Each url In {"default.aspx", "Default1.aspx"}
                Dim page = New Site().GetPage(url)
                Assert.Contains("<title>" & root(0) & "</title>", page)
                Assert.Contains("<h2>" & root(1) & "</h2>", page)
                Dim titles = Regex.Matches(page, "NewsDetailsHome\.aspx\?id=\d+&#39;\)""><a href='#'>([^<]*)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
                Dim cut = If(url = "default.aspx", longTitle.Substring(0, 48) & "...", longTitle)
                Assert.Equal({mark & " five", cut, mark & " three", mark & " two"}, titles)
                Assert.Contains("NewsDetailsHome.aspx?id=" & longId & "&#39;", page)
            Next
        Finally
            Site.Sql("DELETE FROM as_News WHERE Title LIKE '" & mark & "%'")
        End Try
    End Sub

    <Fact>
    Public Sub Default1ShowsTheQuickLinksTheNewsPictureAndTheWelcomeText()
        Dim picture = Site.Sql("SELECT TopPicture FROM as_Pages WHERE ID = 10650").Trim()
        Site.Sql("UPDATE as_Pages SET TopPicture = '.\contents\images\10650top.gif' WHERE ID = 10650")
        Dim page As String
        Try
            page = New Site().GetPage("Default1.aspx")
        Finally
            Site.Sql("UPDATE as_Pages SET TopPicture = '" & picture & "' WHERE ID = 10650")
        End Try
        Dim quick = Regex.Match(page, "<table id=""QuickLinksTable"">.*?</table>", RegexOptions.Singleline).Value
        Assert.Contains("href='http://www.parish.example/main.aspx?Level=2&ID=2901' target='_self'>Mass Times</a>", quick)
        Assert.Contains("onclick=""javascript:window.open(&#39;http://www.diocese.example&#39;)""><a style='COLOR: #555737; FONT-SIZE: 12px' href='#'>Diocese Website</a>", quick)
        Assert.Contains("<td id=""NewsImageTD""><img id=""NewsTop"" src="".\contents\images\10650top.gif""", page)
        Assert.Contains("<img id=""Image1"" src=""contents/images/47top.jpg""", page)
        Assert.Contains("<span id=""FatherNameSpan"">Father John</span>", page)
        Assert.Contains("<span id=""WelcomeLbl"">Welcome to our parish and school community.</span>", page)
    End Sub

    <Fact>
    Public Sub TheMenuListsTheFixedSectionsWithTheirMenuChildren()
        Dim menu = Regex.Match(New Site().GetPage("default.aspx"), "<ul id='nav'>.*</ul>").Value
        Dim sections = Regex.Matches(menu, "<li><a href='[^']*' target='[^']*'>([A-Z ]+)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
        Assert.Equal({"CHURCH", "SCHOOL", "PREP", "BOOSTERS", "CALENDAR", "SPECIAL EVENTS", "CONTACT US"}, sections)
        ' A page without a URL of its own opens in main.aspx, one with a URL goes there; under PREP at Level 3.
        Assert.Contains("<a href='http://parish.example/main.aspx?Level=1&ID=2801' target='_self'>Parish Life</a>", menu)
        Assert.Contains("<a href='http://www.diocese.example' target='_blank'>Diocese</a>", menu)
        Assert.Contains("<a href='http://parish.example/main.aspx?Level=3&ID=8154' target='_self'>Prep Classes</a>", menu)
        Assert.Contains("<a href='http://sms.parish.example/school/school.aspx' target='_self'>School Home</a>", menu)
        ' Ministries is not a menu item.
        Assert.DoesNotContain("Ministries", menu)
    End Sub

    <Fact>
    Public Sub AContentPageShowsItsTextPicturesContactsLinksAndNavigation()
        Dim name = Unique("Youth")
        Dim parent = NewPage(name, "28", "'.\contents\images\2801top.gif', '.\contents\images\2801right.gif', 'Youth hall'")
        Dim sibling = NewPage(name & " sib", "28")
        Dim child = NewPage(name & " child", parent)
        Site.Sql("INSERT INTO as_RelContacts (Page_ID, Heading, InfoText) VALUES (" & parent & ", 'Youth leader', 'leader@parish.example');" &
                 "INSERT INTO as_ContactLinks (Page_ID, LinkName, LinkURL, LinkPic) VALUES (" & parent & ", 'Youth camp', 'http://camp.example', '')")
        Dim browser As New Site()
        Dim page = browser.GetPage("main.aspx?ID=" & parent & "&Level=1")
        Assert.Contains("<span id=""lblPageHeading"">" & name & "</span>", page)
        Assert.Contains("<span id=""lblBodyHeading"">Heading of " & name & "</span>", page)
        Assert.Contains("<p>Body of " & name & "</p>", page)
        Assert.Contains("<img id=""imgTop"" src="".\contents\images\2801top.gif""", page)
        Assert.Contains("<img id=""imgRight"" src="".\contents\images\2801right.gif""", page)
        Assert.Contains("<span id=""lblPicDesc"">Youth hall</span>", page)
        Assert.Contains("<h3>Youth leader</h3><p>leader@parish.example</p>", page)
        Assert.Contains("<a href='http://camp.example'>Youth camp</a>", page)
        ' The left navigation lists the section's pages with this one marked; a click opens another.
        Assert.Matches("class=""nav1linkon"" href=""[^""]*"">" & name & "</a>", page)
        Dim target = Regex.Match(page, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">" & name & " sib</a>").Groups(1).Value
        browser.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", target}})
        Assert.Equal("/main.aspx?Level=1&ID=" & sibling, browser.LastUrl)
        Assert.Contains("<p>Body of " & name & " sib</p>", browser.LastPage)

        ' At Level 2 the parent is marked; a page without pictures shows none.
        page = New Site().GetPage("main.aspx?ID=" & child & "&Level=2")
        Assert.Matches("class=""nav1linkon"" href=""[^""]*"">" & name & "</a>", page)
        Assert.DoesNotContain("id=""imgTop""", page)
        Assert.DoesNotContain("id=""lblPicDesc""", page)
    End Sub

    <Fact>
    Public Sub TheHeaderShowsTheBulletinInTheChurchSectionAndTheSmsLoginElsewhere()
        Dim church = New Site().GetPage("main.aspx?ID=" & NewPage(Unique("Choir"), NewPage(Unique("Music"), "28")) & "&Level=2")
        Assert.Contains("<a id=""ClientTopPageNew1_smslogin"" href=""http://www.thecatholicdirectory.com/directory.cfm?fuseaction=display_site_info&amp;siteid=58620"">WEEKLY&nbsp;BULLETIN</a>", church)
        Assert.Contains("<td id=""ClientTopPageNew1_AlumniTD"" style=""display:none;;"">", church)
        Dim school = New Site().GetPage("main.aspx?ID=3001&Level=1")
        Assert.Contains("<a id=""ClientTopPageNew1_smslogin"" href=""http://parish-sms.example"">SMS&nbsp;LOGIN</a>", school)
        Assert.Contains("<td id=""ClientTopPageNew1_AlumniTD""><a href=""AlumniForm.aspx"">", school)
    End Sub

    <Fact>
    Public Sub TheCounterShowsThePagesHits()
        Dim page = NewPage(Unique("Counted"), "28")
        Site.Sql("INSERT INTO as_BannerHits (Page_ID) VALUES (" & page & "), (" & page & "), (" & page & ")")
        Dim admin As New Site()
        admin.GetPage("admins/Login.aspx")
        admin.Click("btnLogin", New Dictionary(Of String, String) From {{"txtUserName", "admin"}, {"txtPassword", "admin"}})
        Assert.Contains("Hit Counts for this page: 00000003", admin.GetPage("admins/MgrContent.aspx?Level=1&ID=" & page))
    End Sub

    <Fact>
    Public Sub TheTournamentEntryLinksReachTheScheduleAndTheCoachSignUp()
        Dim browser As New Site()
        Dim page = browser.GetPage("TournamentEntryPage.aspx")
        Dim schedule = Regex.Match(page, "id=""TournamentEntryPage1_Schedule"" href=""([^""]*)""").Groups(1).Value
        Dim signUp = Regex.Match(page, "id=""TournamentEntryPage1_CoachSignUp"" href=""([^""]*)""").Groups(1).Value
        Assert.Contains("id=""ViewSchedule1_ScheduleGrid""", browser.GetPage(schedule))
        Assert.Contains("<h1>Coach sign-up</h1>", browser.GetPage(signUp))
    End Sub
End Class
