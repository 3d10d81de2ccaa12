Imports Xunit

''' <summary>admins/Login.aspx, the admin's and the teachers' password changes, Teachers/default.aspx.</summary>
Public Class LoginTests
    ''' <summary>
    ''' Starts from a new Site rather than one shared with earlier logins, fetches the login form
    ''' and posts both credentials with btnLogin. Callers read LastUrl for where the login ended and
    ''' LastPage for its message.
    ''' </summary>
    Friend Shared Function LogIn(user As String, password As String) As Site
        Dim browser As New Site()
        browser.GetPage("admins/Login.aspx")
        browser.Click("btnLogin", New Dictionary(Of String, String) From {{"txtUserName", user}, {"txtPassword", password}})
        Return browser
    End Function

    ''' <summary>
    ''' Each account lands on its own start page. The teacher's home must also link to its five
    ''' pages by bare relative href, so an absolute or rewritten link fails the Contains check.
    ''' </summary>
    <Fact>
    Public Sub EachUserReachesItsOwnArea()
        Assert.Equal("/admins/default.aspx", LogIn("admin", "admin").LastUrl)
        Assert.Equal("/Schedulers/default.aspx", LogIn("scheduleadmin", "schedule").LastUrl)
        Assert.Equal("/Schedulers/RFCalendar.aspx", LogIn("rfcadmin", "rfcalendar").LastUrl)
        Dim teacher = LogIn("teacher", "teacher")
        Assert.Equal("/Teachers/TeacherHome.aspx", teacher.LastUrl)
        For Each link In {"ClassCalender.aspx", "ClassAssignment.aspx", "MgrClassAssignments.aspx", "TeachersFileManager.aspx", "ChangePassword.aspx"}
            Assert.Contains("href=""" & link & """", teacher.LastPage)
        Next
        ' The class in the session: the class's assignment list opens instead of failing.
        teacher.GetPage("Teachers/MgrClassAssignments.aspx")
        ' An OK status with an unchanged URL means the page rendered instead of redirecting back
        ' to the login.
        Assert.Equal(Net.HttpStatusCode.OK, teacher.Status)
        Assert.Equal("/Teachers/MgrClassAssignments.aspx", teacher.LastUrl)
    End Sub

    <Fact>
    Public Sub AWrongPasswordShowsTheMessageForEveryUser()
        ' A wrong password leaves every account on Login.aspx with the same message rather than
        ' redirecting.
        For Each user In {"admin", "scheduleadmin", "rfcadmin", "teacher"}
            Dim browser = LogIn(user, "wrong")
            Assert.Equal("/admins/Login.aspx", browser.LastUrl)
            Assert.Contains("Invalid username or password !", browser.LastPage)
        Next
    End Sub

    <Fact>
    Public Sub ATeacherChangesItsPasswordOnlyWithTheRightOldOne()
        ' A unique login name keeps this teacher's rows apart from the shared accounts, and the
        ' Finally block removes both inserted rows.
        Dim name = Site.Unique("t")
        Site.Sql("INSERT INTO as_Teachers (LoginName, Password) VALUES ('" & name & "', 'old1'); INSERT INTO as_Teachers_Classes VALUES ('" & name & "', 100)")
        Try
            Dim browser = LogIn(name, "old1")
            browser.GetPage("Teachers/ChangePassword.aspx")
            ' Every call submits new1 as the new password and varies only the old password and the
            ' confirmation, so each of the first two calls trips one check. The successful change
            ' must come last, since afterwards old1 no longer logs in.
            Dim change = Function(old As String, confirm As String) browser.Click("ChangeTeacherPass1$btnSave", New Dictionary(Of String, String) From {
                {"ChangeTeacherPass1$txtOldPass", old}, {"ChangeTeacherPass1$txtNewPass", "new1"}, {"ChangeTeacherPass1$txtConfPass", confirm}})
            Assert.Contains("Old Password is incorrect!", change("wrong", "new1"))
            Assert.Contains("did not match!", change("old1", "other"))
            Assert.Contains("Password changed successfully!", change("old1", "new1"))
            ' Fresh logins show that the stored password itself changed, not just this session.
            Assert.Contains("Invalid username or password !", LogIn(name, "old1").LastPage)
            Assert.Equal("/Teachers/TeacherHome.aspx", LogIn(name, "new1").LastUrl)
        Finally
            ' Runs even when an assertion fails; the class row is deleted before the teacher row
            ' it names.
            Site.Sql("DELETE FROM as_Teachers_Classes WHERE TeacherLoginName = '" & name & "'; DELETE FROM as_Teachers WHERE LoginName = '" & name & "'")
        End Try
    End Sub

    <Fact>
    Public Sub TheAreasSendVisitorsWithoutTheirLoginToTheLoginPage()
        ' Each page gets a new Site with no login, and each must end on the login page.
        For Each page In {"Teachers/default.aspx", "Teachers/ChangePassword.aspx", "Teachers/TeachersFileManager.aspx", "admins/AdminFileManager.aspx", "Schedulers/default.aspx", "Schedulers/RFCalendar.aspx"}
            Dim visitor As New Site()
            visitor.GetPage(page)
            Assert.Equal("/admins/Login.aspx", visitor.LastUrl)
        Next
        ' A login reaches only its own area. The teacher is sent to the login page from the
        ' schedulers' start, while the schedule admin opening RFCalendar lands on its own start
        ' page instead.
        Dim teacher = LogIn("teacher", "teacher")
        teacher.GetPage("Schedulers/default.aspx")
        Assert.Equal("/admins/Login.aspx", teacher.LastUrl)
        Dim scheduler = LogIn("scheduleadmin", "schedule")
        scheduler.GetPage("Schedulers/RFCalendar.aspx")
        Assert.Equal("/Schedulers/default.aspx", scheduler.LastUrl)
        ' A session that holds another login has no teacher to change the password of.
        scheduler.GetPage("Teachers/ChangePassword.aspx")
        Assert.Equal("/admins/Login.aspx", scheduler.LastUrl)
        scheduler.GetPage("Teachers/ClassCalender.aspx")
        Assert.Equal("/admins/Login.aspx", scheduler.LastUrl)
    End Sub
End Class

''' <summary>
''' DisableParallelization runs this collection apart from all others, because it changes the admin
''' password that other classes log in with.
''' </summary>
<CollectionDefinition("admin password", DisableParallelization:=True)>
Public Class AdminPasswordCollection
End Class

''' <summary>Changes the one admin's password, so it runs apart from the tests that log in as admin.</summary>
<Collection("admin password")>
Public Class AdminPasswordTests
    <Fact>
    Public Sub TheAdminPasswordChangesOnlyWithTheRightOldOneAndTheNextLoginNeedsTheNewOne()
        Dim newPassword = Site.Unique("p")
        Try
            Dim browser As New Site()
            browser.GetPage("admins/changePassword1.aspx")
            ' The old password goes in the field named txtUserName; each call reuses the same
            ' browser and the unique new password.
            Dim change = Function(old As String, confirm As String) browser.Click("btnchangePassword", New Dictionary(Of String, String) From {
                {"txtUserName", old}, {"txtPassword", newPassword}, {"txtConfirmPass", confirm}})
            Assert.Contains("Old Password is incorrect", change("wrong", newPassword))
            Assert.Contains("Password and Confirm password does not match", change("admin", "other"))
            ' A successful change redirects to admins/default.aspx instead of showing a message.
            change("admin", newPassword)
            Assert.Equal("/admins/default.aspx", browser.LastUrl)
            Assert.Contains("Invalid username or password !", LoginTests.LogIn("admin", "admin").LastPage)
            Assert.Equal("/admins/default.aspx", LoginTests.LogIn("admin", newPassword).LastUrl)
        Finally
            ' Restores the password the other tests log in with, whether or not the test passed.
            Site.Sql("UPDATE as_AdminUsers SET password = 'admin' WHERE userid = 'admin'")
        End Try
    End Sub
End Class
