Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>A teacher's class assignments (Teachers/ClassAssignment.aspx and MgrClassAssignments.aspx).</summary>
Public Class ClassAssignmentTests
    ''' <summary>
    ''' Logs in through the login form as the "teacher" account and returns that browser session.
    ''' Each test that calls it gets a new Site, so its cookies and last page are its own.
    ''' </summary>
    Private Shared Function Teacher() As Site
        Dim site As New Site()
        site.GetPage("admins/Login.aspx")
        site.Click("btnLogin", New Dictionary(Of String, String) From {{"txtUserName", "teacher"}, {"txtPassword", "teacher"}})
        Return site
    End Function

    ''' <summary>Fills the assignment form shown last and clicks Save, with an attachment if a file name is given.</summary>
    Private Shared Function Save(site As Site, title As String, subject As String, body As String, Optional file As String = Nothing) As String
        ' Each entry is (form field, file name, bytes). The content is "text of " plus the name,
        ' so a download can be matched to what was sent; for example, notes.txt reads back as
        ' "text of notes.txt".
        Dim files As New List(Of Tuple(Of String, String, Byte()))
        ' With no file name the list stays empty and the post carries no file. The edit test
        ' relies on this to check that an existing attachment is kept.
        If file IsNot Nothing Then files.Add(Tuple.Create("AttachementFile", file, Text.Encoding.ASCII.GetBytes("text of " & file)))
        ' The fields are posted against the form shown last, so the caller must first load
        ' ClassAssignment.aspx, either new or with ?ID=. The returned text is the page that
        ' follows Save.
        Return site.Upload(New Dictionary(Of String, String) From {
            {"txtTitle", title}, {"txtSubject", subject}, {"txtStartDate", "9/1/2025"}, {"txtEndDate", "9/5/2025"},
            {"txtSubmitDate", "9/8/2025"}, {"EWEHTMLCONTENT", body}, {"btnNewAssignment", "Save"}}, files)
    End Function

    ''' <summary>Clicks the attachment link of an assignment page; the site redirects to the file, whose URL is returned.</summary>
    Private Shared Function OpenAttachment(site As Site, page As String) As String
        ' Loads the assignment page again so that the postback below is made from a fresh copy of
        ' that form.
        site.GetPage(page)
        ' __EVENTTARGET names the link to fire. The answer comes from LastUrl after the redirect,
        ' not from the page text.
        site.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkAttachment"}})
        Return site.LastUrl
    End Function

    ''' <summary>
    ''' Takes one assignment through four steps: create with a file, save without a file, save with
    ''' a new file, and remove the attachment. After each step it checks the stored file through its
    ''' URL.
    ''' </summary>
    <Fact>
    Public Sub TeacherCreatesReadsChangesAndRemovesAnAssignment()
        Dim site = Teacher()
        Dim title = Site.Unique("Essay ")
        site.GetPage("Teachers/ClassAssignment.aspx")
        Dim page = Save(site, title, "English", "<p>Read <b>chapter 2</b></p>", "notes.txt")
        ' After the first Save the browser ends on the new record's ?ID= address, which is the
        ' assignment's address for the rest of the test.
        Dim url = site.LastUrl
        Assert.Matches("/Teachers/ClassAssignment\.aspx\?ID=\d+$", url)
        Assert.Contains("value=""" & title & """", page)
        ' The closing </div> right after the markup shows that the body is written out as HTML and
        ' not escaped.
        Assert.Contains("<p>Read <b>chapter 2</b></p></div>", page)
        ' The stored name may gain a numeric suffix, such as notes_12.txt, so the pattern allows
        ' an optional _digits before .txt.
        Assert.Matches(">notes(_\d+)?\.txt</a>", page)
        ' first keeps the attachment URL; later steps compare against it to tell whether the file
        ' was replaced.
        Dim first = OpenAttachment(site, url)
        Assert.Equal("text of notes.txt", site.LastPage)

        ' Saved without a new file, the assignment keeps its attachment.
        site.GetPage(url)
        page = Save(site, title & " v2", "English", "<p>Read chapter 3</p>", Nothing)
        Assert.Contains("value=""" & title & " v2""", page)
        Assert.Contains("<p>Read chapter 3</p></div>", page)
        ' An unchanged URL means the attachment was neither replaced nor renamed.
        Assert.Equal(first, OpenAttachment(site, url))

        ' A new file replaces the old one on disk.
        site.GetPage(url)
        Save(site, title & " v2", "English", "<p>Read chapter 3</p>", "sheet.txt")
        Dim second = OpenAttachment(site, url)
        Assert.Equal("text of sheet.txt", site.LastPage)
        ' The earlier file's URL now answers 404, so the old file was deleted and not left beside
        ' the new one.
        site.GetPage(first)
        Assert.Equal(HttpStatusCode.NotFound, site.Status)

        site.GetPage(url)
        ' Firing lnkRemoveAttachment takes the link off the page. The request that follows shows
        ' the file itself is gone too.
        page = site.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "lnkRemoveAttachment"}})
        Assert.DoesNotContain("lnkAttachment", page)
        site.GetPage(second)
        Assert.Equal(HttpStatusCode.NotFound, site.Status)
    End Sub

    ''' <summary>
    ''' Creates eleven assignments, one more than a page holds. Only the first has a file, and its
    ''' URL is kept to check that deleting the row also deletes the file.
    ''' </summary>
    <Fact>
    Public Sub TeacherPagesSortsAndDeletesCheckedAssignments()
        Dim site = Teacher()
        Dim tag = Site.Unique("")
        ' Subjects are the tag plus -a through -k (ChrW(97 + i) for i = 0 to 10), so their text
        ' order equals creation order: tag-a sorts first and tag-k last.
        Dim subjects = Enumerable.Range(0, 11).Select(Function(i) tag & "-" & ChrW(97 + i)).ToList()
        Dim attachment As String = Nothing
        For i = 0 To 10
            site.GetPage("Teachers/ClassAssignment.aspx")
            Save(site, "List " & i, subjects(i), "", If(i = 0, "list.txt", Nothing))
            ' Right after Save, LastUrl is the saved assignment's page, so its attachment link is
            ' opened from there.
            If i = 0 Then attachment = OpenAttachment(site, site.LastUrl)
        Next

        ' Eleven rows need two pages of ten; paging keeps the sort, which flips on each click.
        site.GetPage("Teachers/MgrClassAssignments.aspx")
        ' Posts the grid's header link. The assertions below expect the subjects in ascending
        ' order after this first click.
        site.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "DG_Assignments$ctl01$ctl01"}})
        Dim rows = AllPages(site)
        ' Element 4 is the page number that AllPages appends. A non-zero value on the last row
        ' proves the rows span more than one page.
        Assert.True(rows.Last()(4) <> "0")
        ' Only subjects starting with the tag are compared, so rows from other tests may sit
        ' between them without failing the check.
        Assert.Equal(subjects, rows.Select(Function(r) r(3)).Where(Function(s) s.StartsWith(tag)))
        site.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "DG_Assignments$ctl01$ctl01"}})
        ' A second click on the same header reverses the order. Reverse flips the expected list in
        ' place to match.
        subjects.Reverse()
        Assert.Equal(subjects, AllPages(site).Select(Function(r) r(3)).Where(Function(s) s.StartsWith(tag)))

        ' Check this test's rows page by page and delete them with "Delete Selected".
        FirstPage(site)
        Do
            Dim mine = PageRows(site).Where(Function(r) r(3).StartsWith(tag)).ToList()
            If mine.Count > 0 Then
                ' Each check box of this test's rows is posted as "on", keyed by its control name
                ' (element 1 of the row).
                Dim fields = mine.ToDictionary(Function(r) r(1), Function(r) "on")
                ' The Delete Selected button's name carries a control index. The index is read
                ' from the page rather than fixed, and posting the button's value fires the
                ' delete.
                fields(Regex.Match(site.LastPage, "name=""(DG_Assignments\$ctl\d+\$DeleteSelected)""").Groups(1).Value) = "Delete Selected"
                ' After a delete the loop reads the same page again. It moves to the next page
                ' only when the current one holds none of this test's rows, and it stops when no
                ' ">" link is left.
                site.Post(fields)
            ElseIf Pager(site, "&gt;") IsNot Nothing Then
                site.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Pager(site, "&gt;")}})
            Else
                Exit Do
            End If
        Loop
        ' AllPages goes back to page one first, so this check covers every page.
        Assert.DoesNotContain(AllPages(site), Function(r) r(3).StartsWith(tag))
        ' Deleting the first assignment's row has also removed its attachment from disk.
        site.GetPage(attachment)
        Assert.Equal(HttpStatusCode.NotFound, site.Status)
    End Sub

    ''' <summary>
    ''' Covers three rules: a title is required, an assignment of another class does not open, and
    ''' the manager page needs a login.
    ''' </summary>
    <Fact>
    Public Sub AssignmentNeedsATitleALoginAndItsOwnClass()
        Dim site = Teacher()
        site.GetPage("Teachers/ClassAssignment.aspx")
        Assert.Contains("Assignment Title was not entered!", Save(site, "", "Math", "<p>x</p>"))
        ' No ?ID= in the URL means the failed save created no record.
        Assert.DoesNotContain("?ID=", site.LastUrl)

        ' An assignment of another class does not open: the page turns to a new one.
        Dim other = Site.Sql("INSERT INTO as_ClassAssignments (ClassPageID, AsignTitle) VALUES (-7, 'Other class'); SELECT LAST_INSERT_ID();").Trim()
        Try
            Dim page = site.GetPage("Teachers/ClassAssignment.aspx?ID=" & other)
            Assert.Contains("Create New Class Assignment", page)
            Assert.DoesNotContain("Other class", page)
        Finally
            ' Deleting in Finally removes the row even when an assertion fails, so other tests'
            ' lists do not see it.
            Site.Sql("DELETE FROM as_ClassAssignments WHERE AsignID=" & other)
        End Try

        ' A fresh Site has never logged in, so the request is sent to the login page instead.
        Dim stranger As New Site()
        stranger.GetPage("Teachers/MgrClassAssignments.aspx")
        Assert.Equal("/admins/Login.aspx", stranger.LastUrl)
    End Sub

    ''' <summary>The list's rows on the page shown: AsignID, check box name, title, subject.</summary>
    Private Shared Function PageRows(site As Site) As List(Of String())
        ' Group 1 is the title attribute of the check box's span, group 2 the check box name,
        ' group 3 the link text and group 4 the next cell. Rows whose markup differs from this
        ' pattern are not returned.
        Return Regex.Matches(site.LastPage, "<span title=""(\d+)""><input[^>]*name=""([^""]+)""[^>]*/></span></td><td><a[^>]*>([^<]*)</a></td><td>([^<]*)</td>").
            Cast(Of Match)().Select(Function(m) New String() {m.Groups(1).Value, m.Groups(2).Value, m.Groups(3).Value, m.Groups(4).Value}).ToList()
    End Function

    ''' <summary>The postback target of the list's "&lt;" or "&gt;" pager link, if it is a link.</summary>
    Private Shared Function Pager(site As Site, arrow As String) As String
        ' The arrow text must follow the link, so "&lt;" and "&gt;" select the previous or next
        ' link. On the first or last page that arrow is plain text, no match is found, and Nothing
        ' is returned.
        Dim m = Regex.Match(site.LastPage, "__doPostBack\(&#39;(DG_Assignments\$ctl\d+\$ctl0[01])&#39;,&#39;&#39;\)"">" & arrow & "</a>")
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function

    ''' <summary>
    ''' Clicks "&lt;" until it stops being a link, leaving the first page shown. The target is read
    ''' again on each pass because it comes from the newly returned page.
    ''' </summary>
    Private Shared Sub FirstPage(site As Site)
        While Pager(site, "&lt;") IsNot Nothing
            site.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Pager(site, "&lt;")}})
        End While
    End Sub

    ''' <summary>The rows of every page, first to last, each with its page number added.</summary>
    Private Shared Function AllPages(site As Site) As List(Of String())
        FirstPage(site)
        Dim rows As New List(Of String())
        Dim pageNo = 0
        Do
            Dim found = PageRows(site)
            ' A page with more than ten rows would mean the pager is not splitting the list.
            Assert.True(found.Count <= 10)
            ' Each row gets its zero-based page number as a fifth element; for example, rows on
            ' the second page end in "1".
            rows.AddRange(found.Select(Function(r) r.Concat({pageNo.ToString()}).ToArray()))
            ' The last page has no ">" link. The rows are returned at that point, with the last
            ' page still shown.
            If Pager(site, "&gt;") Is Nothing Then Return rows
            site.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Pager(site, "&gt;")}})
            pageNo += 1
        Loop
    End Function
End Class
