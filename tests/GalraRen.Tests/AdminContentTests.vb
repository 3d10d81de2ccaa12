Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>What the admin's content tests share: the pages are made as the admin makes them, with
''' the link manager.</summary>
Friend Module AdminPages
    Friend Function Fields(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim all As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 2 Step 2
            all(pairs(i)) = pairs(i + 1)
        Next
        Return all
    End Function

    ''' <summary>Adds a page under the parent from the footer of linkmgr.aspx; returns its ID.</summary>
    Friend Function NewPage(admin As Site, parentId As String, name As String, Optional url As String = "", Optional type As String = "Internal", Optional menu As Boolean = False) As String
        ' The parent's link manager must be fetched first: its footer row holds the new-link
        ' inputs, and the Click below is sent from this page.
        Dim page = admin.GetPage("admins/linkmgr.aspx?ID=" & parentId)
        ' The footer's control prefix (DG_Links$ctl plus digits) depends on the grid's rows, so it
        ' is read from the txtNewLinkName input rather than fixed. If no input matches, the prefix
        ' is empty and the field names go out bare.
        Dim footer = Regex.Match(page, "name=""(DG_Links\$ctl\d+\$)txtNewLinkName""").Groups(1).Value
        ' chkWindow is always sent as on. chkMenu is added only when menu is True, since a form
        ' post simply leaves out an unchecked box.
        Dim add = Fields(footer & "txtNewLinkName", name, footer & "txtNewURL", url, footer & "drpNewType", type, footer & "chkWindow", "on")
        If menu Then add(footer & "chkMenu") = "on"
        admin.Click(footer & "btnInsert", add)
        ' The ID is read back from the database, not from the response. MAX(ID) takes the newest
        ' page with this name under this parent, which is the one just made as long as the name is
        ' unique to the run.
        Return Site.Sql("SELECT MAX(ID) FROM as_Pages WHERE ParentID = " & parentId & " AND PageName = '" & name & "'").Trim()
    End Function

    ''' <summary>The postback target of the link with this text in the first table row (or the whole
    ''' page) that holds the given text.</summary>
    Friend Function Target(page As String, linkText As String, Optional rowText As String = Nothing) As String
        ' Without rowText the whole page is searched, so the first matching link anywhere on it
        ' wins.
        Dim scope = page
        If rowText IsNot Nothing Then
            ' Rows are matched lazily across lines. First throws when no row holds rowText, which
            ' ends the test there. Example: Target(page, "Edit", "Office x") takes the row with
            ' that heading and then its Edit link.
            scope = Regex.Matches(page, "<tr>.*?</tr>", RegexOptions.Singleline).Cast(Of Match)().First(Function(m) m.Value.Contains(rowText)).Value
        End If
        ' Matches the HTML-encoded __doPostBack call that a link renders, with its quotes written
        ' as &#39;; group 1 is the event target. A link that is not found gives an empty string,
        ' not an error.
        Return Regex.Match(scope, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)""[^>]*>" & Regex.Escape(linkText) & "</a>").Groups(1).Value
    End Function

    ''' <summary>Posts the page shown last back as the event of the given control (a link's click).</summary>
    Friend Function PostBack(browser As Site, target As String, Optional more As Dictionary(Of String, String) = Nothing) As String
        ' A dictionary passed in is used itself and gets __EVENTTARGET added. This lets the values
        ' of edited grid boxes go out in the same post as the link's event.
        Dim all = If(more, New Dictionary(Of String, String))
        all("__EVENTTARGET") = target
        Return browser.Post(all)
    End Function

    ''' <summary>The text of each row of the table with this id.</summary>
    Friend Function Rows(page As String, id As String) As List(Of String)
        ' The id goes into the pattern unescaped. The lazy .*? with Singleline ends the match at
        ' the first closing table tag after the opening one.
        Dim table = Regex.Match(page, "<table[^>]*id=""" & id & """.*?</table>", RegexOptions.Singleline).Value
        ' Each row's tags become spaces, then entities are decoded, runs of whitespace collapse to
        ' one space and the ends are trimmed. So "<td>Office
        ' x</td><td>555-0100</td><td><a>Edit</a></td>" gives "Office x 555-0100 Edit". Header rows
        ' are kept, which is why the expected lists begin with the heading text.
        Return Regex.Matches(table, "<tr>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().
            Select(Function(m) Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(m.Groups(1).Value, "<[^>]+>", " ")), "\s+", " ").Trim()).ToList()
    End Function

    ''' <summary>
    ''' Every test picture uploads these same bytes. AdminToolsTests compares a file the server
    ''' wrote against them.
    ''' </summary>
    Friend ReadOnly Gif As Byte() = Convert.FromBase64String("R0lGODlhAQABAIAAAP///wAAACH5BAEAAAAALAAAAAABAAEAAAICRAEAOw==")

    ''' <summary>
    ''' One file entry as (form field, file name, content), the shape that Upload takes for its
    ''' files.
    ''' </summary>
    Friend Function Picture(field As String, fileName As String) As List(Of Tuple(Of String, String, Byte()))
        Return New List(Of Tuple(Of String, String, Byte())) From {Tuple.Create(field, fileName, Gif)}
    End Function
End Module

''' <summary>The admin's page editor admins/MgrContent.aspx, and the class assignments
''' it leads to.</summary>
Public Class AdminContentTests
    <Fact>
    Public Sub TheAdminSavesAPagesTextAndChangesItsPictures()
        Dim admin = LoginTests.LogIn("admin", "admin")
        ' NewPage's lookup by name and the text asserts below both rely on this name matching no
        ' other page.
        Dim name = Site.Unique("pg")
        Dim id = NewPage(admin, "42", name)
        Dim url = "admins/MgrContent.aspx?Level=1&ID=" & id
        ' The editor is loaded first so that the button click is sent from it.
        admin.GetPage(url)
        admin.Click("btnUpdate", Fields("txtPageName", name & " saved", "txtPageHeading", "Heading of " & name, "EWE1HTMLCONTENT", "<p>Body of <b>" & name & "</b></p>"))
        ' The reload shows that the three fields were stored, not just echoed back by the post.
        Dim page = admin.GetPage(url)
        Assert.Contains("value=""" & name & " saved""", page)
        Assert.Contains("value=""Heading of " & name & """", page)
        ' The body comes back as raw HTML directly before </div>, written into the page unescaped.
        Assert.Contains("<p>Body of <b>" & name & "</b></p></div>", page)

        page = admin.Upload(Fields("btnTopPicUpdate", "Upload"), Picture("TopPicture", "top.gif"))
        ' The stored file name is the page ID put before the uploaded name, so each page's top
        ' picture is a file of its own.
        Assert.Contains("src=""..\contents\images\" & id & "top.gif""", page)
        page = admin.Upload(Fields("btnRightPicUpdate", "Update", "txtImageDesc", "Caption of " & name), Picture("RightPicture", "right.gif"))
        ' Unlike the top picture, the asserted pattern needs a ?number suffix on the right
        ' picture's src.
        Assert.Matches("src=""\.\.\\contents\\images\\" & id & "right\.gif\?\d+""", page)
        Assert.Contains("value=""Caption of " & name & """", page)
        ' A file that is no picture is refused.
        page = admin.Upload(Fields("btnTopPicUpdate", "Upload"), New List(Of Tuple(Of String, String, Byte())) From {Tuple.Create("TopPicture", "notes.txt", Gif)})
        Assert.Contains("src=""..\contents\images\" & id & "top.gif""", page)
        Dim file As New Site()
        file.GetPage("contents/images/" & id & "top.gif")
        Assert.Equal(HttpStatusCode.OK, file.Status)

        ' The remove links are postbacks outside any grid row, so their control names are passed
        ' directly with no Target lookup.
        page = PostBack(admin, "lnkTopPicRemove")
        Assert.Contains("id=""imgTop"" src=""..\contents\images\noimage.jpg""", page)
        page = PostBack(admin, "lnkRightPicRemove")
        Assert.Contains("id=""imgRight"" src=""..\contents\images\noimage.jpg""", page)
        ' Removing the right picture also takes its caption out of the stored page.
        Assert.DoesNotContain("Caption of " & name, admin.GetPage(url))
    End Sub

    <Fact>
    Public Sub TheAdminAddsEditsAndDeletesAPagesContactsAndLinks()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim name = Site.Unique("pc")
        ' NewPage runs inside the URL expression, so the new page's editor is the page shown last
        ' for the clicks that follow.
        admin.GetPage("admins/MgrContent.aspx?Level=1&ID=" & NewPage(admin, "42", name))
        admin.Click("AddRelContact1$btnSave", Fields("AddRelContact1$txtHeading", "Office " & name, "AddRelContact1$txtInfo", "555-0100"))
        Dim page = admin.Click("AddRelContact1$btnSave", Fields("AddRelContact1$txtHeading", "Coach " & name, "AddRelContact1$txtInfo", "coach@example.org"))
        ' The grid lists contacts in order of entry below its header row. "Edit Delete" are the
        ' two link texts at the end of each row.
        Assert.Equal({"Heading Information", "Office " & name & " 555-0100 Edit Delete", "Coach " & name & " coach@example.org Edit Delete"}, Rows(page, "DG_RelatedContacts"))
        ' Target picks the Edit link of the row holding this heading, so the grid opens that row
        ' for editing.
        page = PostBack(admin, Target(page, "Edit", "Office " & name))
        ' The first two DG_RelatedContacts$ input names in page order are taken as the edited
        ' row's heading box and information box.
        Dim boxes = Regex.Matches(page, "name=""(DG_RelatedContacts\$[^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        ' Update is looked up with no row text, so the first Update link on the page is taken.
        page = PostBack(admin, Target(page, "Update"), Fields(boxes(0), "Office hours " & name, boxes(1), "9 to 5"))
        ' The delete targets the other contact, so after it only the edited row is left.
        page = PostBack(admin, Target(page, "Delete", "Coach " & name))
        Assert.Equal({"Heading Information", "Office hours " & name & " 9 to 5 Edit Delete"}, Rows(page, "DG_RelatedContacts"))
        ' Empty heading with some information: the message shows. Only the message is asserted.
        page = admin.Click("AddRelContact1$btnSave", Fields("AddRelContact1$txtHeading", "", "AddRelContact1$txtInfo", "no heading"))
        Assert.Contains("Contact heading or contact information cannot be left empty !", page)

        ' The related links follow the same add, edit, update and delete flow. Here the second row
        ' is edited and the first deleted, the reverse of the contacts.
        admin.Click("AddRelLinks1$btnSave", Fields("AddRelLinks1$txtLinkText", "Parish " & name, "AddRelLinks1$txtLinkAddress", "http://parish.example"))
        page = admin.Click("AddRelLinks1$btnSave", Fields("AddRelLinks1$txtLinkText", "School " & name, "AddRelLinks1$txtLinkAddress", "http://school.example"))
        Assert.Equal({"Link Address", "Parish " & name & " http://parish.example Edit Delete", "School " & name & " http://school.example Edit Delete"}, Rows(page, "DG_RelatedLinks"))
        page = PostBack(admin, Target(page, "Edit", "School " & name))
        boxes = Regex.Matches(page, "name=""(DG_RelatedLinks\$[^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        page = PostBack(admin, Target(page, "Update"), Fields(boxes(0), "Our school " & name, boxes(1), "http://school.example/home"))
        page = PostBack(admin, Target(page, "Delete", "Parish " & name))
        Assert.Equal({"Link Address", "Our school " & name & " http://school.example/home Edit Delete"}, Rows(page, "DG_RelatedLinks"))
        ' Link text with an empty address is refused in the same way.
        page = admin.Click("AddRelLinks1$btnSave", Fields("AddRelLinks1$txtLinkText", "No address", "AddRelLinks1$txtLinkAddress", ""))
        Assert.Contains("New link text and address location cannot be left empty !", page)
    End Sub

    <Fact>
    Public Sub TheNavigationReachesFourLevelsAndManageLinksOpensTheLinkManager()
        Dim admin = LoginTests.LogIn("admin", "admin")
        ' Each new page goes under the one before, giving a chain 42, a, b, c, d that reaches four
        ' levels below page 42.
        Dim a = NewPage(admin, "42", Site.Unique("na"))
        Dim b = NewPage(admin, a, Site.Unique("nb"))
        Dim c = NewPage(admin, b, Site.Unique("nc"))
        Dim d = NewPage(admin, c, Site.Unique("nd"))
        Dim page = admin.GetPage("admins/MgrContent.aspx?ID=42")
        ' The level-1 link is written with double quotes and &amp;, while deeper links use single
        ' quotes and a raw &; each assert matches its own form exactly.
        Assert.Contains("href=""MgrContent.aspx?Level=1&amp;ID=" & a & """", page)
        Assert.Contains("return OpenWindow(42);", page)
        page = admin.GetPage("admins/MgrContent.aspx?Level=1&ID=" & a)
        Assert.Contains("href='MgrContent.aspx?Level=2&ID=" & b & "'", page)
        Assert.Contains("return OpenWindow(" & a & ");", page)
        page = admin.GetPage("admins/MgrContent.aspx?Level=2&ID=" & b)
        Assert.Contains("href='MgrContent.aspx?Level=3&ID=" & c & "'", page)
        Assert.Contains("return OpenWindow(" & b & ");", page)
        page = admin.GetPage("admins/MgrContent.aspx?Level=3&ID=" & c)
        Assert.Contains("href='MgrContent.aspx?Level=4&ID=" & d & "'", page)
        Assert.Contains("return OpenWindow(" & c & ");", page)
        page = admin.GetPage("admins/MgrContent.aspx?Level=4&ID=" & d)
        ' At level 4 the link to d stays at Level=4 and carries the class nav4linkon.
        Assert.Contains("href='MgrContent.aspx?Level=4&ID=" & d & "' class='nav4linkon'", page)
        Assert.Contains("<script language='javascript' src='OpenWindow.js'></script>", page)
        Assert.Contains("window.open('linkmgr.aspx?ID=' + id", admin.GetPage("admins/OpenWindow.js"))
    End Sub

    <Fact>
    Public Sub SavingAPageInOneSharedTreeCopiesThatTreeOverTheOther()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim name = Site.Unique("sh")
        Try
            ' Trees 268 and 222 are the pair this test uses. A page is made under 268, and its
            ' copy is looked for under 222.
            Dim page268 = NewPage(admin, "268", name)
            Dim child = NewPage(admin, page268, name & " child")
            Site.Sql("UPDATE as_Pages SET PageName = 'Ann''s " & name & " child' WHERE ID = " & child)
            admin.GetPage("admins/MgrContent.aspx?Level=1&ID=" & page268)
            ' The save is the step after which the copy under 222 is looked for.
            admin.Click("btnUpdate", Fields("txtPageName", name, "txtPageHeading", name, "EWE1HTMLCONTENT", "<p>First " & name & "</p>"))
            ' The copy is found only by its name under parent 222.
            Dim copy = Site.Sql("SELECT ID FROM as_Pages WHERE ParentID = 222 AND PageName = '" & name & "'").Trim()
            Assert.Contains("<p>First " & name & "</p></div>", admin.GetPage("admins/MgrContent.aspx?Level=1&ID=" & copy))
            Assert.Contains(name & " child", admin.GetPage("admins/linkmgr.aspx?ID=" & copy))
            Assert.Equal("Ann's " & name & " child", Site.Sql("SELECT PageName FROM as_Pages WHERE ParentID = " & copy).Trim())

            ' Saved in the copy, the page comes back into the first tree with its child.
            admin.GetPage("admins/MgrContent.aspx?Level=1&ID=" & copy)
            admin.Click("btnUpdate", Fields("txtPageName", name, "txtPageHeading", name, "EWE1HTMLCONTENT", "<p>Second " & name & "</p>"))
            Dim back = Site.Sql("SELECT ID FROM as_Pages WHERE ParentID = 268 AND PageName = '" & name & "'").Trim()
            ' The page brought back gets a new ID under 268, not the first one, so the first
            ' tree's page is replaced rather than updated.
            Assert.NotEqual(page268, back)
            Assert.Contains("<p>Second " & name & "</p></div>", admin.GetPage("admins/MgrContent.aspx?Level=1&ID=" & back))
            Assert.Contains(name & " child", admin.GetPage("admins/linkmgr.aspx?ID=" & back))
        Finally
            ' Runs even when an assert fails. Children are found through their parent's name
            ' because the child was renamed. The second DELETE then removes the named pages in
            ' both trees.
            Site.Sql("DELETE c FROM as_Pages c JOIN as_Pages p ON c.ParentID = p.ID WHERE p.PageName = '" & name & "'; DELETE FROM as_Pages WHERE PageName = '" & name & "'")
        End Try
    End Sub

    ''' <summary>A class page: a new sibling of the seeded class page 100 becomes a class too.</summary>
    Private Shared Function NewClass(admin As Site) As String
        ' Parent 1 is where the summary's seeded class page sits; the class tests open these pages
        ' in the editor at Level=2.
        Return NewPage(admin, "1", Site.Unique("class"))
    End Function

    <Fact>
    Public Sub AClassPageTakesItsTeacherAndLeadsToItsCalendar()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim classId = NewClass(admin)
        Dim teacher = Site.Unique("t")
        ' The teacher is inserted directly, so the dropdown has an entry that this test controls.
        Site.Sql("INSERT INTO as_Teachers (LoginName, Password, FirstName, LastName) VALUES ('" & teacher & "', 'pw', 'Ann', '" & teacher & "')")
        Dim url = "admins/MgrContent.aspx?Level=2&ID=" & classId
        admin.GetPage(url)
        Dim page = admin.Post(Fields("__EVENTTARGET", "DDL_Teachers", "DDL_Teachers", teacher))
        Assert.Contains("<option selected=""selected"" value=""" & teacher & """>Ann " & teacher & "</option>", page)
        Assert.Equal(teacher, Site.Sql("SELECT TeacherLoginName FROM as_Teachers_Classes WHERE ClassPageID = " & classId).Trim())
        ' Choosing the prompt item clears the assignment. The query then trims to "" whether the
        ' row is gone or its column is empty.
        page = admin.Post(Fields("__EVENTTARGET", "DDL_Teachers", "DDL_Teachers", "Select Class Teacher"))
        Assert.Contains("<option selected=""selected"" value=""Select Class Teacher"">", page)
        Assert.Equal("", Site.Sql("SELECT TeacherLoginName FROM as_Teachers_Classes WHERE ClassPageID = " & classId).Trim())

        ' LastUrl is where the postback ended, ViewCalender.aspx with Level=1, even though the
        ' editor was at Level=2.
        PostBack(admin, "lnkViewCalendar")
        Assert.Equal("/admins/ViewCalender.aspx?ID=" & classId & "&Level=1&view=Calendar", admin.LastUrl)
        Assert.Contains("id=""ECalender""", admin.LastPage)
    End Sub

    <Fact>
    Public Sub TheAdminWritesAClassAssignmentAndDeletesItFromTheClassList()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim classId = NewClass(admin)
        Dim title = Site.Unique("hw")
        admin.GetPage("admins/MgrContent.aspx?Level=2&ID=" & classId)
        PostBack(admin, "lnkClassAssignments")
        Assert.Equal("/admins/ClassAssignments.aspx", admin.LastUrl)
        ' The new-assignment link's href is read from the page and is relative to admins/.
        admin.GetPage("admins/" & Regex.Match(admin.LastPage, "id=""hlnkNewAssignment"" href=""([^""]*)""").Groups(1).Value)
        ' Each save posts the whole form with the same subject, dates and body; only the title and
        ' the files change.
        Dim save = Function(t As String, files As List(Of Tuple(Of String, String, Byte()))) admin.Upload(Fields(
            "txtTitle", t, "txtSubject", "Math", "txtStartDate", "1/5/2027", "txtEndDate", "1/9/2027", "txtSubmitDate", "1/11/2027",
            "EWEHTMLCONTENT", "<p>Page <i>5</i></p>", "btnNewAssignment", "Save"), files)
        ' The attachment's content is text, so that the download below can be compared with it.
        Dim page = save(title, New List(Of Tuple(Of String, String, Byte())) From {Tuple.Create("AttachementFile", "sheet.txt", Text.Encoding.ASCII.GetBytes("sheet of " & title))})
        Dim url = admin.LastUrl
        ' The first save lands on the assignment's own page, identified by AsignID.
        Assert.Matches("^/admins/ClassAssignment\.aspx\?AsignID=\d+$", url)
        Assert.Contains("value=""" & title & """", page)
        Assert.Contains("<p>Page <i>5</i></p></div>", page)
        page = save(title & " v2", New List(Of Tuple(Of String, String, Byte())))
        Assert.Contains("value=""" & title & " v2""", page)
        ' The pattern allows an _digits suffix on the stored attachment name as well as the plain
        ' name.
        Assert.Matches(">sheet(_\d+)?\.txt</a>", page)
        ' The attachment postback serves the file itself, so LastPage is its text and LastUrl its
        ' address.
        PostBack(admin, "lnkAttachment")
        Dim attachment = admin.LastUrl
        Assert.Equal("sheet of " & title, admin.LastPage)

        page = admin.GetPage("admins/ClassAssignments.aspx")
        ' The class list links the new title to the same ClassAssignment.aspx?AsignID address.
        Assert.Contains(url.Substring("/admins/".Length) & """>" & title & " v2</a>", page)
        ' Of the rows whose checkbox sits in a span with a numeric title, the first is taken. The
        ' test assumes this is its own assignment.
        Dim check = Regex.Match(page, "<span title=""\d+""><input[^>]*name=""(DG_Assignments\$ctl\d+\$chkDelete)""").Groups(1).Value
        Dim delete = Regex.Match(page, "name=""(DG_Assignments\$ctl\d+\$DeleteSelected)""").Groups(1).Value
        ' The grid's delete button is clicked with only that one box on.
        page = admin.Click(delete, Fields(check, "on"))
        Assert.DoesNotContain(title, page)
        admin.GetPage(attachment)
        ' The attachment goes with the assignment: its address then answers 404.
        Assert.Equal(HttpStatusCode.NotFound, admin.Status)
        admin.GetPage("admins/ClassAssignments.aspx")
        ' The back link returns to the class's editor at Level=2.
        PostBack(admin, "lnkBack2eClass")
        Assert.Equal("/admins/MgrContent.aspx?Level=2&ID=" & classId, admin.LastUrl)
    End Sub
End Class
