Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' With DisableParallelization, this collection's tests run while no other collection runs. Tests
''' that read the home pages then never see half-changed settings.
''' </summary>
<CollectionDefinition("home page settings", DisableParallelization:=True)>
Public Class HomePageSettingsCollection
End Class

''' <summary>The admin tools that change what the home pages show (the news, the news picture,
''' the site title and slogan): they run apart from the tests that read the home pages.</summary>
<Collection("home page settings")>
Public Class AdminNewsAndSloganTests
    ''' <summary>
    ''' Only the date, title and type vary. The source link, summary and details are the same for
    ''' every item.
    ''' </summary>
    Private Shared Function NewsFields(newsDate As String, title As String, type As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"dateTB", newsDate}, {"titleTB", title}, {"sourceLinkTB", "http://www.parish.example/news"},
            {"summaryTB", "Cookies and cakes in the hall."}, {"DetailsTB", "All proceeds go to the library."}, {"NewsTypeDDL", type}}
    End Function

    ''' <summary>Adds a news item through addNews.aspx and returns its ID from the News list.</summary>
    Friend Shared Function AddNews(browser As Site, title As String, Optional newsDate As String = "01/15/2098", Optional type As String = "home") As String
        ' The bare address opens the form in add mode, which the assert checks before saving.
        browser.GetPage("admins/addNews.aspx")
        Assert.Contains("Add News", browser.LastPage)
        Assert.Contains("News successfully saved", browser.Click("SaveBtn", NewsFields(newsDate, title, type)))
        ' The ID is taken from the first addNews.aspx?id= link after the bold title. Singleline
        ' lets .*? cross lines, and the title goes into the pattern unescaped.
        Return Regex.Match(browser.GetPage("admins/News.aspx"), "<b>" & title & "</b>.*?addNews\.aspx\?id=(\d+)'", RegexOptions.Singleline).Groups(1).Value
    End Function

    Private Shared Function NewsRow(page As String, id As String) As String
        ' One row: a tr whose second cell holds a bold title, reaching the delete link of this ID.
        ' The tempered token keeps the match inside one row. No match gives "", so the Contains
        ' asserts on it fail.
        Return Regex.Match(page, "<tr><td[^>]*>[^<]*</td><td[^>]*><b>[^<]*</b>(?:(?!</tr>).)*action=delete&id=" & id & "'", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub ANewsItemIsAddedAndEditedAndTheNewsListAndTheHomePageShowIt()
        Dim title = Site.Unique("Bake sale ")
        Dim browser = LoginTests.LogIn("admin", "admin")
        Dim id = AddNews(browser, title)
        Try
            ' After AddNews the page shown last is the News list, so the row is taken from it.
            Assert.Contains("01/15/2098", NewsRow(browser.LastPage, id))
            ' A new Site with no login sees the item on default.aspx because its type is home.
            Assert.Contains(">" & title & "</a>", New Site().GetPage("default.aspx"))

            Dim page = browser.GetPage("admins/addNews.aspx?id=" & id)
            Assert.Contains("Edit News", page)
            Assert.Contains("value=""01/15/2098""", page)
            Assert.Contains("value=""" & title & """", page)
            Assert.Contains("<option selected=""selected"" value=""home"">", page)
            ' The edit moves the date and changes the type to church.
            Assert.Contains("News successfully updated", browser.Click("SaveBtn", NewsFields("02/20/2098", title & " moved", "church")))

            Dim row = NewsRow(browser.GetPage("admins/News.aspx"), id)
            Assert.Contains("02/20/2098", row)
            Assert.Contains("<b>" & title & " moved</b>", row)
            ' A church item is not home news.
            Assert.DoesNotContain(title, New Site().GetPage("default.aspx"))
        Finally
            ' The delete link is a plain GET, run even when an assert fails so that the item does
            ' not stay on the home page.
            browser.GetPage("admins/News.aspx?action=delete&id=" & id)
        End Try
    End Sub

    <Fact>
    Public Sub ANewsItemIsDisabledEnabledAndDeletedFromTheNewsList()
        Dim title = Site.Unique("Car wash ")
        Dim browser = LoginTests.LogIn("admin", "admin")
        Dim id = AddNews(browser, title)
        ' An enabled item's row offers Disable. Each action link returns the list again with the
        ' row's link switched.
        Assert.Contains("action=disable&id=" & id & "'>Disable</a>", NewsRow(browser.LastPage, id))

        Assert.Contains("action=enable&id=" & id & "'>Enable</a>", NewsRow(browser.GetPage("admins/News.aspx?action=disable&id=" & id), id))
        Assert.DoesNotContain(title, New Site().GetPage("default.aspx"))

        Assert.Contains("action=disable&id=" & id & "'>Disable</a>", NewsRow(browser.GetPage("admins/News.aspx?action=enable&id=" & id), id))
        Assert.Contains(">" & title & "</a>", New Site().GetPage("default.aspx"))

        ' Only a signed-in admin's link acts.
        Assert.Contains("<b>" & title & "</b>", New Site().GetPage("admins/News.aspx?action=delete&id=" & id))
        ' Sent by the admin, the same link removes the item from the list and from as_News.
        Assert.DoesNotContain(title, browser.GetPage("admins/News.aspx?action=delete&id=" & id))
        Assert.Equal("0", Site.Sql("SELECT COUNT(*) FROM as_News WHERE ID = " & id).Trim())
    End Sub

    <Fact>
    Public Sub TheNewsPagesTopPictureIsUploadedAndRemoved()
        ' Climbs five folders up from the test binaries to the site's source tree, where the
        ' server writes the picture.
        Dim file = IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "GalraRen", "src", "contents", "images", "10650top.gif")
        Dim browser As New Site()
        ' No login is made before the upload.
        browser.GetPage("admins/News.aspx")
        Dim page = browser.Upload(Fields("btnTopPicUpdate", "Upload top picture"), Picture("TopPicture", "top.gif"))
        ' Page record 10650 holds this picture. Its file name is the record ID before top.gif, as
        ' with content pages.
        Assert.Contains("src=""..\contents\images\10650top.gif""", page)
        ' (The mariadb client doubles the backslashes it prints.)
        Assert.Equal(".\contents\images\10650top.gif", Site.Sql("SELECT TopPicture FROM as_Pages WHERE ID = 10650").Trim().Replace("\\", "\"))
        ' The file on disk holds exactly the uploaded bytes.
        Assert.Equal(Gif, IO.File.ReadAllBytes(file))

        ' Removing the picture clears the column and deletes the file.
        page = browser.Click("RemoveTPic")
        Assert.DoesNotContain("id=""imgTop""", page)
        Assert.Equal("", Site.Sql("SELECT TopPicture FROM as_Pages WHERE ID = 10650").Trim())
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub TheSiteTitleSloganAndIntroLinesAreEditedAndReadBack()
        Dim browser As New Site()
        Dim page = browser.GetPage("admins/SetSlogan.aspx")
        Dim original As New Dictionary(Of String, String)
        For Each field In {"txtTitle", "txtSlogan", "txtIntroLine1", "txtIntroLine2", "txtIntroLine3", "txtIntroLine4", "txtIntroLine5"}
            ' The value group is optional, so a field with no value attribute reads as "". Values
            ' are HTML-decoded so that they can be posted back as typed.
            original(field) = Net.WebUtility.HtmlDecode(Regex.Match(page, "<input type=""text""(?: value=""([^""]*)"")?[^>]* name=""" & field & """").Groups(1).Value)
        Next
        ' Six hex characters of a new GUID mark this run's text.
        Dim mark = Guid.NewGuid().ToString("N").Substring(0, 6)
        Try
            browser.Click("btnUpdate", New Dictionary(Of String, String) From {{"txtTitle", "St. Mark " & mark}, {"txtSlogan", "Learning " & mark},
                {"txtIntroLine1", "Welcome " & mark}, {"txtIntroLine2", ""}, {"txtIntroLine3", "Third"}, {"txtIntroLine4", "Fourth"}, {"txtIntroLine5", "Last " & mark}})
            page = New Site().GetPage("admins/SetSlogan.aspx")
            ' The empty second intro line is not asserted, only the lines that hold text.
            For Each expected In {"value=""St. Mark " & mark & """", "value=""Learning " & mark & """", "value=""Welcome " & mark & """",
                                  "value=""Third""", "value=""Fourth""", "value=""Last " & mark & """"}
                Assert.Contains(expected, page)
            Next
            Assert.Contains("St. Mark " & mark, New Site().GetPage("default.aspx"))
        Finally
            ' The form is loaded again before the originals are posted back, even when an assert
            ' fails.
            browser.GetPage("admins/SetSlogan.aspx")
            browser.Click("btnUpdate", original)
        End Try
    End Sub
End Class

Public Class AdminToolsTests
    <Fact>
    Public Sub TheAdminMakesAFolderUploadsDownloadsAndDeletesFilesAndTheFolder()
        Dim folder = Site.Unique("Forms ")
        Dim browser = LoginTests.LogIn("admin", "admin")
        browser.GetPage("admins/AdminFileManager.aspx")
        Dim page = browser.Click("NewFolderBtn", New Dictionary(Of String, String) From {{"FolderNameTB", folder}, {"FolderDescTB", "Office forms"}})
        ' A new folder lists with a count of zero files.
        Assert.Contains("<b>" & folder & "</b> (0 files)", page)
        ' The new folder can take files at once.
        Dim dirId = Regex.Match(page, "<option value=""(\d+)"">" & folder & "</option>").Groups(1).Value
        Assert.NotEqual("", dirId)

        ' Five file fields, uploadedFile1 to uploadedFile5, each with its own text. Only the first
        ' file gets a display name.
        Dim files = Enumerable.Range(1, 5).Select(Function(i) Tuple.Create("uploadedFile" & i, "form" & i & ".txt", Text.Encoding.ASCII.GetBytes("form number " & i))).ToList()
        page = browser.Upload(New Dictionary(Of String, String) From {{"dirid", dirId}, {"display_name1", "Permission slip"}, {"upload_files", "Upload"}}, files)
        Assert.Contains("<b>" & folder & "</b> (5 files)", page)
        Assert.Contains(">Permission slip</a>", page)
        ' Without a display name a file is listed under its own name.
        Assert.Contains(">form5.txt</a>", page)

        Dim fileId = Regex.Match(page, "down_file=(\d+)"">form5.txt</a>").Groups(1).Value
        ' down_file answers with the file's raw content.
        Assert.Equal("form number 5", browser.GetPage("admins/AdminFileManager.aspx?down_file=" & fileId))

        ' Deleting a file is a GET, and the listed count drops from 5 to 4.
        page = browser.GetPage("admins/AdminFileManager.aspx?del_file=" & fileId)
        Assert.Contains("<b>" & folder & "</b> (4 files)", page)
        Assert.DoesNotContain(">form5.txt</a>", page)

        page = browser.GetPage("admins/AdminFileManager.aspx?del_dir=" & dirId)
        Assert.DoesNotContain(folder, page)
        ' Deleting the folder also removes its file rows.
        Assert.Equal("0", Site.Sql("SELECT COUNT(*) FROM as_DocumentFiles WHERE dirid = " & dirId).Trim())
        ' The page leaves the files on disk (the admin's are kept under class 0): they go with the test.
        IO.Directory.Delete(IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "GalraRen", "src", "contents", "teachers", "0", dirId), True)
    End Sub

    <Fact>
    Public Sub AFolderNeedsAName()
        Dim browser = LoginTests.LogIn("admin", "admin")
        browser.GetPage("admins/AdminFileManager.aspx")
        ' The count is compared as the raw text the Sql call prints, before and after.
        Dim before = Site.Sql("SELECT COUNT(*) FROM as_DocumentDirs WHERE DirType = 'admin'")
        ' A name of blanks is treated as empty and refused.
        Assert.Contains("Folder name is required", browser.Click("NewFolderBtn", New Dictionary(Of String, String) From {{"FolderNameTB", "  "}, {"FolderDescTB", "no name"}}))
        Assert.Equal(before, Site.Sql("SELECT COUNT(*) FROM as_DocumentDirs WHERE DirType = 'admin'"))
    End Sub

    <Fact>
    Public Sub TheAdminEditsANoticeEmailListAndACyoDropDownList()
        Dim mark = Site.Unique("")
        Dim browser As New Site()
        Dim census = Regex.Match(browser.GetPage("admins/FormEmails.aspx"), "id=""Census_txtEmails"">([^<]*)</textarea>").Groups(1).Value
        ' Each list has its own Update button under its own control prefix.
        browser.Click("CYO$Update", New Dictionary(Of String, String) From {{"CYO$txtEmails", "cyo-" & mark & "@localhost"}})
        browser.Click("CYOSportsDDL$Update", New Dictionary(Of String, String) From {{"CYOSportsDDL$txtEmails", "Basketball," & mark}})

        Dim page = New Site().GetPage("admins/FormEmails.aspx")
        Assert.Matches("id=""CYO_txtEmails"">\s*cyo-" & mark & "@localhost</textarea>", page)
        Assert.Matches("id=""CYOSportsDDL_txtEmails"">\s*Basketball," & mark & "</textarea>", page)
        ' Each list keeps its own text.
        Assert.Contains("id=""Census_txtEmails"">" & census & "</textarea>", page)
        ' The CYO list is stored in the admin's row of as_AdminUsers.
        Assert.Equal("cyo-" & mark & "@localhost", Site.Sql("SELECT cyoemails FROM as_AdminUsers WHERE userid = 'admin'").Trim())
    End Sub

    <Fact>
    Public Sub TheNoticeEmailListsOpenedPastThePoolSizeLeaveTheSiteAnswering()
        ' Each view reads 11 lists; the connection pool holds 100.
        Dim browser As New Site()
        ' At 11 lists a view, 110 views make 1210 reads, over twelve times the pool's size.
        For i = 1 To 110
            browser.GetPage("admins/FormEmails.aspx")
            Assert.Equal(Net.HttpStatusCode.OK, browser.Status)
        Next
        Dim watch = Diagnostics.Stopwatch.StartNew()
        browser.GetPage("main.aspx?ID=28&Level=1")
        Assert.Equal(Net.HttpStatusCode.OK, browser.Status)
        ' The five-second bound fails a request that stalls.
        Assert.InRange(watch.Elapsed.TotalSeconds, 0, 5)
    End Sub

    <Fact>
    Public Sub TheTeachersArePagedSortedAndTheCheckedOnesDeletedWithTheirPictures()
        Dim mark = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim pictures = IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "GalraRen", "src", "contents", "teachers")
        IO.Directory.CreateDirectory(pictures)
        ' Eleven teachers whose last names sort after everyone else's: one more than a page.
        Dim names = Enumerable.Range(10, 11).Select(Function(i) "zz" & mark & i).ToList()
        Site.Sql("INSERT INTO as_Teachers (LoginName, Password, FirstName, LastName, PicturePath) VALUES " &
                 String.Join(",", names.Select(Function(n) "('" & n & "', 'x', 'Pat', 'Zz" & n & "', '" & n & ".gif')")))
        For Each n In names
            IO.File.WriteAllBytes(IO.Path.Combine(pictures, n & ".gif"), {71, 73, 70})
        Next
        Try
            Dim browser As New Site()
            Dim page = browser.GetPage("admins/MgrTeachers.aspx")
            Dim sortByLastName = Regex.Match(page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Last name</a>").Groups(1).Value
            browser.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", sortByLastName}, {"__EVENTARGUMENT", ""}})
            page = browser.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", sortByLastName}, {"__EVENTARGUMENT", ""}})
            ' Descending: the first page holds the ten highest, zz..20 down to zz..11.
            Dim shown = Regex.Matches(page, "<td>(zz" & mark & "\d+)</td>").Select(Function(m) m.Groups(1).Value).ToList()
            ' 10 to 20 reversed gives 20 to 11 on the first page, leaving 10 for page 2.
            Assert.Equal(names.AsEnumerable().Reverse().Take(10), shown)

            Dim toPage2 = Regex.Match(page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">2</a>").Groups(1).Value
            page = browser.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", toPage2}, {"__EVENTARGUMENT", ""}})
            ' Page 2 holds only the eleventh teacher.
            Assert.Equal("zz" & mark & "10", Regex.Match(page, "<td>(zz" & mark & "\d+)</td>").Groups(1).Value)

            ' Check the one teacher of this page, and delete.
            Dim box = Regex.Match(page, "title=""zz" & mark & "10""><input id=""[^""]*"" type=""checkbox"" name=""([^""]+)""").Groups(1).Value
            Dim deleteButton = Regex.Match(page, "name=""([^""]*DeleteSelected)""").Groups(1).Value
            page = browser.Click(deleteButton, New Dictionary(Of String, String) From {{box, "on"}})
            Assert.DoesNotContain("zz" & mark & "10<", page)
            ' The row is gone from as_Teachers.
            Assert.Equal("", Site.Sql("SELECT LoginName FROM as_Teachers WHERE LoginName = 'zz" & mark & "10'").Trim())
            ' The deleted teacher's picture is removed, while a teacher who was not checked keeps
            ' theirs.
            Assert.False(IO.File.Exists(IO.Path.Combine(pictures, "zz" & mark & "10.gif")))
            Assert.True(IO.File.Exists(IO.Path.Combine(pictures, "zz" & mark & "11.gif")))
        Finally
            ' Cleanup removes every row with this run's mark. File.Delete does not throw for the
            ' file that is already gone.
            Site.Sql("DELETE FROM as_Teachers WHERE LoginName LIKE 'zz" & mark & "%'")
            For Each n In names
                IO.File.Delete(IO.Path.Combine(pictures, n & ".gif"))
            Next
        End Try
    End Sub
End Class
