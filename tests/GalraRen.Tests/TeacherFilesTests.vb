Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Teachers/TeachersFileManager.aspx and Teachers/add_files.aspx: the teachers' shared folders, files kept per class.</summary>
Public Class TeacherFilesTests
    ''' <summary>A teacher of a new class page, logged in: the class starts without files or events.</summary>
    Friend Shared Function NewTeacher() As Site
        ' The class page is created under parent 1. LAST_INSERT_ID runs in the same mariadb call,
        ' so it returns this insert's id. Trim removes the trailing newline the client prints.
        Dim name = Site.Unique("t")
        Dim classId = Site.Sql("INSERT INTO as_Pages (PageName, BodyHeading, ParentID, PageType) VALUES ('" & name & "', '" & name & "', 1, 'Class'); SELECT LAST_INSERT_ID()").Trim()
        ' Creates the teacher and links them to the class, so each call yields a teacher with an
        ' empty class of their own.
        Site.Sql("INSERT INTO as_Teachers (LoginName, Password) VALUES ('" & name & "', 'pw'); INSERT INTO as_Teachers_Classes VALUES ('" & name & "', " & classId & ")")
        Return LoginTests.LogIn(name, "pw")
    End Function

    ''' <summary>
    ''' Returns the number from the download link whose text is the name, or an empty string if
    ''' there is none.
    ''' </summary>
    Friend Shared Function FileId(page As String, name As String) As String
        Return Regex.Match(page, "down_file=(\d+)"">" & name & "</a>").Groups(1).Value
    End Function

    ''' <summary>
    ''' Builds the (field, file name, content) tuple that Site.Upload expects, with the text as
    ''' UTF-8 bytes.
    ''' </summary>
    Private Shared Function File(field As String, name As String, text As String) As Tuple(Of String, String, Byte())
        Return Tuple.Create(field, name, Encoding.UTF8.GetBytes(text))
    End Function

    <Fact>
    Public Sub ATeacherUploadsFilesSeesThemCountedDownloadsOneAndDeletesIt()
        Dim browser = NewTeacher()
        Dim page = browser.GetPage("Teachers/TeachersFileManager.aspx")
        ' Takes the value of the "Class documents" option from the folder dropdown.
        Dim folderId = Regex.Match(page, "<option value=""(\d+)"">Class documents</option>").Groups(1).Value
        Dim named = Site.Unique("Named"), plain = Site.Unique("plain") & ".txt"
        ' The first file gets a display name. The second gets an empty one, so it should be listed
        ' under its file name.
        page = browser.Upload(New Dictionary(Of String, String) From {{"dirid", folderId}, {"display_name1", named}, {"display_name2", ""}, {"upload_files", "Upload"}},
            {File("uploadedFile1", "first.txt", "first file"), File("uploadedFile2", plain, "second file")})
        ' The upload ends on the file manager page, even when it redirects.
        Assert.Equal("/Teachers/TeachersFileManager.aspx", browser.LastUrl)
        ' The folder heading counts both uploads.
        Assert.Contains("Class documents</b> (2 files)", page)
        Assert.Contains(">" & plain & "</a>", page)
        Dim id = FileId(page, named)
        ' A visitor who is not signed in deletes nothing.
        Call New Site().GetPage("Teachers/TeachersFileManager.aspx?del_file=" & id)
        ' The anonymous request left the file in place, so the owner can still download it.
        Assert.Equal("first file", browser.GetPage("Teachers/TeachersFileManager.aspx?down_file=" & id))
        page = browser.GetPage("Teachers/TeachersFileManager.aspx?del_file=" & id)
        Assert.DoesNotContain(named, page)
        ' The count drops from 2 to 1.
        Assert.Contains("Class documents</b> (1 files)", page)
        ' Another teacher's file manager does not list this class's file, so files are kept per
        ' class.
        Assert.DoesNotContain(plain, LoginTests.LogIn("teacher", "teacher").GetPage("Teachers/TeachersFileManager.aspx"))
    End Sub

    <Fact>
    Public Sub AddFilesFillsTheChosenFolderAndDeletingTheFolderTakesItsFilesAlong()
        Dim folder = Site.Unique("Folder")
        ' Inserts a folder of type 'teachers' directly and takes its id from the same call.
        Dim folderId = Site.Sql("INSERT INTO as_DocumentDirs (name, description, DirType) VALUES ('" & folder & "', '', 'teachers'); SELECT LAST_INSERT_ID()").Trim()
        Dim browser = NewTeacher()
        ' add_files receives the folder through its id parameter, so the upload form needs no
        ' dirid field.
        browser.GetPage("Teachers/add_files.aspx?id=" & folderId)
        Dim name = Site.Unique("Doc")
        Dim plain = Site.Unique("plain") & ".txt"
        Dim page = browser.Upload(New Dictionary(Of String, String) From {{"display_name1", name}, {"display_name2", ""}, {"upload_files", "Upload"}},
            {File("uploadedFile1", "doc.txt", "folder file"), File("uploadedFile2", plain, "second file")})
        Assert.Equal("/Teachers/TeachersFileManager.aspx", browser.LastUrl)
        ' The tempered pattern stops at the next </b>. It therefore requires the named link inside
        ' this folder's section, after its "(2 files)" count.
        Assert.Matches(folder & "</b> \(2 files\)(?:(?!</b>)[\s\S])*>" & name & "</a>", page)
        ' Without a display name a file is listed under its own name.
        Assert.Contains(">" & plain & "</a>", page)
        Dim id = FileId(page, name)
        ' del_dir removes the folder from the listing together with its files.
        page = browser.GetPage("Teachers/TeachersFileManager.aspx?del_dir=" & folderId)
        Assert.DoesNotContain(folder, page)
        Assert.DoesNotContain(name, page)
        ' The old id no longer yields the file's content.
        Assert.DoesNotContain("folder file", browser.GetPage("Teachers/TeachersFileManager.aspx?down_file=" & id))
    End Sub
End Class
