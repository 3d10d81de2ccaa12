Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>What a visitor sees of a class: its assignments and its files, as the teacher
''' wrote and uploaded them through the teachers' pages.</summary>
Public Class ClassViewTests
    ''' <summary>A new class page with its teacher, logged in; returns the teacher and the class page ID.</summary>
    Private Shared Function NewClass() As Tuple(Of Site, String)
        ' Writes a class page to the database with PageType 'Class'. LAST_INSERT_ID() gives its
        ' ID, and Trim removes whitespace from the output.
        Dim name = Site.Unique("c")
        Dim classId = Site.Sql("INSERT INTO as_Pages (PageName, BodyHeading, ParentID, PageType) VALUES ('" & name & "', '" & name & "', 1, 'Class'); SELECT LAST_INSERT_ID()").Trim()
        ' A teacher login with the same name is created and linked to the class, so the
        ' assignments and files the tests add belong to this class alone.
        Site.Sql("INSERT INTO as_Teachers (LoginName, Password) VALUES ('" & name & "', 'pw'); INSERT INTO as_Teachers_Classes VALUES ('" & name & "', " & classId & ")")
        Dim teacher As New Site()
        teacher.GetPage("admins/Login.aspx")
        ' Logs in with those credentials; the returned Site carries that teacher's session.
        teacher.Click("btnLogin", New Dictionary(Of String, String) From {{"txtUserName", name}, {"txtPassword", "pw"}})
        Return Tuple.Create(teacher, classId)
    End Function

    ''' <summary>The teacher writes an assignment, with an attachment if a file name is given; returns its ID.</summary>
    Private Shared Function Assign(teacher As Site, title As String, subject As String, body As String, Optional file As String = Nothing) As String
        ' Loading the page without ?ID= gives an empty form, so each call creates a new
        ' assignment.
        teacher.GetPage("Teachers/ClassAssignment.aspx")
        Dim files As New List(Of Tuple(Of String, String, Byte()))
        If file IsNot Nothing Then files.Add(Tuple.Create("AttachementFile", file, Encoding.ASCII.GetBytes("text of " & file)))
        teacher.Upload(New Dictionary(Of String, String) From {
            {"txtTitle", title}, {"txtSubject", subject}, {"txtStartDate", "9/1/2025"}, {"txtEndDate", "9/5/2025"},
            {"txtSubmitDate", "9/8/2025"}, {"EWEHTMLCONTENT", body}, {"btnNewAssignment", "Save"}}, files)
        ' After Save the browser lands on a URL containing ID=digits. The digits are the new
        ' assignment's ID, or an empty string if there is no ID= in the URL.
        Return Regex.Match(teacher.LastUrl, "ID=(\d+)").Groups(1).Value
    End Function

    Private Shared Function Titles(page As String) As List(Of String)
        ' Collects the text of each lnkSelect_ link in page order, which is the order of the list
        ' shown.
        Return Regex.Matches(page, "lnkSelect_\d+"" href=""[^""]*"">([^<]*)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    Private Shared Function Target(page As String, text As String) As String
        ' Finds the __doPostBack target of the link whose text equals text exactly, escaped for
        ' the regex. Pager numbers, column headings and titles are all found this way. With no
        ' such link the result is an empty string.
        Return Regex.Match(page, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">" & Regex.Escape(text) & "</a>").Groups(1).Value
    End Function

    ''' <summary>
    ''' Checks what a visitor sees of a class's assignment list: paging at five rows, sorting by
    ''' subject, and a chosen row showing its text and file.
    ''' </summary>
    <Fact>
    Public Sub AVisitorPagesSortsAndOpensAClassesAssignments()
        Dim made = NewClass()
        Dim visitor As New Site()
        visitor.GetPage("ViewAssignments.aspx?ID=" & made.Item2)
        ' Before any assignment exists, the visitor sees the empty-list message.
        Assert.Contains("No Assignments have been created for this class yet!", visitor.LastPage)

        ' Six assignments, their subjects in the opposite order of their titles.
        For i = 1 To 6
            ' The subject is 7 - i, so Task 1 gets Subject 6 and Task 6 gets Subject 1. Only Task
            ' 2 has a file.
            Assign(made.Item1, "Task " & i, "Subject " & (7 - i), "<p>Do part " & i & "</p>", If(i = 2, "sheet.txt", Nothing))
        Next
        Dim page = visitor.GetPage("ViewAssignments.aspx?ID=" & made.Item2)
        ' Five rows per page: page one holds Task 1 to Task 5, and page "2" holds Task 6 alone.
        Assert.Equal({"Task 1", "Task 2", "Task 3", "Task 4", "Task 5"}, Titles(page))
        page = visitor.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Target(page, "2")}})
        Assert.Equal({"Task 6"}, Titles(page))

        ' Sorted by subject; a chosen row stays marked in the sorted list and shows its text and file.
        page = visitor.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Target(page, "Subject")}})
        ' Sorted by subject, page 1 holds Subject 1 to Subject 5, which are Task 6 down to Task 2.
        page = visitor.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Target(page, "1")}})
        Assert.Equal({"Task 6", "Task 5", "Task 4", "Task 3", "Task 2"}, Titles(page))
        page = visitor.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Target(page, "Task 2")}})
        ' Choosing Task 2 leaves both the list and its order unchanged.
        Assert.Equal({"Task 6", "Task 5", "Task 4", "Task 3", "Task 2"}, Titles(page))
        ' The chosen row is the one rendered with bold text.
        Assert.Matches("<tr style=""font-weight:bold;"">\s*<td>\s*<a id=""[^""]*"" href=""[^""]*"">Task 2</a>", page)
        Assert.Contains("<span id=""ViewAssignments1_lblDetails""><p>Do part 2</p></span>", page)
        Assert.Matches("id=""ViewAssignments1_lnkAttachment"" href=""[^""]*"">sheet(_\d+)?\.txt</a>", page)
        visitor.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "ViewAssignments1$lnkAttachment"}})
        ' The link leads to a file under /contents/Assignments/, and there the stored name always
        ' ends in _digits, even when the link text shows no suffix.
        Assert.Matches("^/contents/Assignments/sheet_\d+\.txt$", visitor.LastUrl)
        Assert.Equal("text of sheet.txt", visitor.LastPage)
    End Sub

    <Fact>
    Public Sub AVisitorOpensOneAssignmentAndItsAttachment()
        Dim made = NewClass()
        Dim title = Site.Unique("Essay")
        Dim id = Assign(made.Item1, title, "English", "<p>Read <b>chapter 2</b></p>", "notes.txt")
        Dim visitor As New Site()
        ' The visitor needs two IDs: the class page (ID) and the assignment (AsignID).
        Dim page = visitor.GetPage("ViewClassAssignment.aspx?ID=" & made.Item2 & "&AsignID=" & id)
        Assert.Contains("<span id=""ViewClassAssignment1_txtTitle"">" & title & "</span>", page)
        Assert.Contains("<span id=""ViewClassAssignment1_txtSubject"">English</span>", page)
        ' The date comes back exactly as it was typed into the form.
        Assert.Contains("<span id=""ViewClassAssignment1_txtSubmitDate"">9/8/2025</span>", page)
        Assert.Contains("<span id=""ViewClassAssignment1_lblDetails""><p>Read <b>chapter 2</b></p></span>", page)
        ' The teacher's page names the file after the next free ID, which is not always the assignment's.
        Assert.Matches("id=""ViewClassAssignment1_lnkAttachment"" href=""[^""]*"">notes(_\d+)?\.txt</a>", page)
        visitor.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "ViewClassAssignment1$lnkAttachment"}})
        Assert.Matches("^/contents/Assignments/notes_\d+\.txt$", visitor.LastUrl)
        Assert.Equal("text of notes.txt", visitor.LastPage)
        ' A link to an assignment that is not there shows the page without one.
        page = visitor.GetPage("ViewClassAssignment.aspx?ID=" & made.Item2 & "&AsignID=" & (CInt(id) + 100000))
        Assert.Equal(Net.HttpStatusCode.OK, visitor.Status)
        Assert.DoesNotContain(title, page)
    End Sub

    ''' <summary>
    ''' A file uploaded to the class documents folder and one uploaded to the class calendar each
    ''' appear on their own visitor page and not on the other.
    ''' </summary>
    <Fact>
    Public Sub AVisitorListsAndDownloadsAClassesFilesAndCalendarFiles()
        Dim made = NewClass()
        Dim teacher = made.Item1
        teacher.GetPage("Teachers/TeachersFileManager.aspx")
        ' The folder ID is read from the "Class documents" option of the teacher's file manager.
        Dim folderId = Regex.Match(teacher.LastPage, "<option value=""(\d+)"">Class documents</option>").Groups(1).Value
        Dim document = Site.Unique("Handout")
        teacher.Upload(New Dictionary(Of String, String) From {{"dirid", folderId}, {"display_name1", document}, {"upload_files", "Upload"}},
            {Tuple.Create("uploadedFile1", "handout.txt", Encoding.UTF8.GetBytes("handout text"))})
        teacher.GetPage("Teachers/ClassCalender.aspx")
        Dim calendar = Site.Unique("Schedule")
        teacher.Upload(New Dictionary(Of String, String) From {{"display_name1", calendar}, {"upload_files", "Upload"}},
            {Tuple.Create("uploadedFile1", "schedule.txt", Encoding.UTF8.GetBytes("December schedule"))})

        Dim visitor As New Site()
        Dim page = visitor.GetPage("ViewFiles.aspx?ID=" & made.Item2)
        ' The count is (1) because the new class holds only the handout just uploaded.
        Assert.Contains("<h3>Class documents (1)</h3>", page)
        Dim id = Regex.Match(page, "down_file=(\d+)"">" & document & "</a>").Groups(1).Value
        ' Requesting down_file=id on the same page returns the file's text.
        Assert.Equal("handout text", visitor.GetPage("ViewFiles.aspx?down_file=" & id))
        Assert.DoesNotContain(calendar, page)

        page = visitor.GetPage("CalenderFiles.aspx?ID=" & made.Item2)
        id = Regex.Match(page, "down_file=(\d+)"">" & calendar & "</a>").Groups(1).Value
        Assert.Equal("December schedule", visitor.GetPage("CalenderFiles.aspx?down_file=" & id))
        Assert.DoesNotContain(document, page)
    End Sub
End Class
