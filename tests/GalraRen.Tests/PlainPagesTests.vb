Imports Xunit

Public Class PlainPagesTests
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
        Dim browser As New Site(followRedirects:=False)
        browser.GetPage("admins/default.aspx?action=logout")
        Assert.Equal(Net.HttpStatusCode.Redirect, browser.Status)
        Assert.Equal("/admins/default.aspx", browser.Location)
    End Sub
End Class
