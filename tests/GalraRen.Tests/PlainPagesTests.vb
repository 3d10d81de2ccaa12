Imports Xunit

Public Class PlainPagesTests
    <Theory>
    <InlineData("ParishMission.aspx", "Parish Mission")>
    <InlineData("SportQuestions.aspx", "Sport Questions")>
    <InlineData("Stats.aspx", "Stats")>
    <InlineData("Stats1.aspx", "Stats")>
    <InlineData("school/school.aspx", "School")>
    Public Sub PlainPageOpens(url As String, heading As String)
        Dim site As New Site()
        Assert.Contains("<h1>" & heading & "</h1>", site.GetPage(url))
        Assert.Equal(Net.HttpStatusCode.OK, site.Status)
    End Sub

    <Fact>
    Public Sub LogoutDropsTheSessionAndGoesToTheDefaultPage()
        Dim site As New Site(followRedirects:=False)
        site.GetPage("admins/default.aspx?action=logout")
        Assert.Equal(Net.HttpStatusCode.Redirect, site.Status)
        Assert.Equal("/admins/default.aspx", site.Location)
    End Sub
End Class
