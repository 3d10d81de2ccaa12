Imports Xunit

Public Class DatabaseJobsTests
    <Fact>
    Public Sub ShowErrorsListsTheNewestErrorsAndClearsThemAll()
        Site.Sql("INSERT INTO as_Errors (DateTime, Page, ErrorMessage) VALUES (NOW(), 'a.aspx', 'Newest failure'), (NOW() - INTERVAL 1 DAY, 'b.aspx', 'Older failure')")
        Dim browser As New Site()
        Dim page = browser.GetPage("admins/show_errors.aspx")
        Assert.True(page.IndexOf("Newest failure") < page.IndexOf("Older failure"))
        page = browser.Click("btnClearErrors")
        Assert.DoesNotContain("failure", page)
        Assert.Equal("0", Site.Sql("SELECT COUNT(*) FROM as_Errors").Trim())
    End Sub

    <Fact>
    Public Sub SiteSearchFindsPagesByAnyWordAndByAllWords()
        Dim word = "w" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Site.Sql("INSERT INTO as_Pages (PageName, Body, BodyHeading, ParentID) VALUES ('Bake sale', 'The " & word & " bake sale helps the school library.', 'Bake sale', 1), ('Car wash', 'The " & word & " car wash is in May.', 'Car wash', 1)")
        Dim browser As New Site()
        browser.GetPage("SiteSearch.aspx")
        Dim page = browser.Click("btnSearch", New Dictionary(Of String, String) From {{"txtSearchText", word & " library"}, {"RBL_SearchType", "Any"}})
        Assert.Contains(">Bake sale</a>", page)
        Assert.Contains(">Car wash</a>", page)
        Assert.Matches("href='main.aspx\?ID=\d+'", page)
        Assert.Contains("<B>" & word & "</B> bake sale", page)
        page = browser.Click("btnSearch", New Dictionary(Of String, String) From {{"txtSearchText", word & " library"}, {"RBL_SearchType", "All"}})
        Assert.Contains(">Bake sale</a>", page)
        Assert.DoesNotContain(">Car wash</a>", page)
    End Sub
End Class
