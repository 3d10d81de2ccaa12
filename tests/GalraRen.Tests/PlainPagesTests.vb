Imports Xunit

Public Class PlainPagesTests
    ''' <summary>
    ''' Each InlineData row runs as its own case; the heading must appear inside an exact h1 element
    ''' and the page must answer OK.
    ''' </summary>
    <Theory>
    <InlineData("ParishMission.aspx", "Parish Mission")>
    <InlineData("SportQuestions.aspx", "Sport Questions")>
    <InlineData("Stats.aspx", "Stats")>
    <InlineData("Stats1.aspx", "Stats")>
    <InlineData("school/school.aspx", "School")>
    Public Sub PlainPageOpens(url As String, heading As String)
        Dim browser As New Site()
        Assert.Contains("<h1>" & heading & "</h1>", browser.GetPage(url))
        Assert.Equal(Net.HttpStatusCode.OK, browser.Status)
    End Sub

    <Fact>
    Public Sub LogoutDropsTheSessionAndGoesToTheDefaultPage()
        Dim browser = LoginTests.LogIn("admin", "admin")
        browser.GetPage("admins/MgrContent.aspx?ID=28")
        Assert.Equal("/admins/MgrContent.aspx?ID=28", browser.LastUrl)
        ' Logout lands on admins/default.aspx. After it, the editor sends the browser back to that
        ' page rather than to the login page.
        browser.GetPage("admins/default.aspx?action=logout")
        Assert.Equal("/admins/default.aspx", browser.LastUrl)
        ' Without the session, the page editor sends the browser away.
        browser.GetPage("admins/MgrContent.aspx?ID=28")
        Assert.Equal("/admins/default.aspx", browser.LastUrl)
    End Sub
End Class
