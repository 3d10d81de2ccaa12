Imports Xunit

''' <summary>
''' Both tests work on rows inserted straight into the database, then check what the pages show.
''' </summary>
Public Class DatabaseJobsTests
    <Fact>
    Public Sub ShowErrorsListsTheNewestErrorsAndClearsThemAll()
        ' 21 errors, a day apart: the 20 newest are listed, newest first, and the oldest is not.
        Site.Sql("INSERT INTO as_Errors (DateTime, Page, ErrorMessage) SELECT NOW() - INTERVAL seq DAY, 'a.aspx', CONCAT('Failure ', seq, '.') FROM seq_0_to_20")
        Dim browser As New Site()
        Dim page = browser.GetPage("admins/show_errors.aspx")
        ' Newest first means Failure 0 appears in the page before Failure 19.
        Assert.True(page.IndexOf("Failure 0.") < page.IndexOf("Failure 19."))
        Assert.DoesNotContain("Failure 20.", page)
        page = browser.Click("btnClearErrors")
        Assert.DoesNotContain("Failure", page)
        ' Clearing empties the table itself, not just the page.
        Assert.Equal("0", Site.Sql("SELECT COUNT(*) FROM as_Errors").Trim())
    End Sub

    <Fact>
    Public Sub SiteSearchFindsPagesByAnyWordAndByAllWords()
        Dim word = Site.Unique("w")
        ' Both pages contain the unique word, but only Bake sale also contains "library".
        Site.Sql("INSERT INTO as_Pages (PageName, Body, BodyHeading, ParentID) VALUES ('Bake sale', 'The " & word & " bake sale helps the school library.', 'Bake sale', 1), ('Car wash', 'The " & word & " car wash is in May.', 'Car wash', 1)")
        Dim browser As New Site()
        browser.GetPage("SiteSearch.aspx")
        Dim page = browser.Click("btnSearch", New Dictionary(Of String, String) From {{"txtSearchText", word & " library"}, {"RBL_SearchType", "Any"}})
        Assert.Contains(">Bake sale</a>", page)
        Assert.Contains(">Car wash</a>", page)
        Assert.Matches("href='main.aspx\?ID=\d+'", page)
        ' The matched word is wrapped in <B> within the excerpt.
        Assert.Contains("<B>" & word & "</B> bake sale", page)
        page = browser.Click("btnSearch", New Dictionary(Of String, String) From {{"txtSearchText", word & " library"}, {"RBL_SearchType", "All"}})
        Assert.Contains(">Bake sale</a>", page)
        Assert.DoesNotContain(">Car wash</a>", page)
        ' Two spaces between the words still search for both.
        page = browser.Click("btnSearch", New Dictionary(Of String, String) From {{"txtSearchText", word & "  library"}, {"RBL_SearchType", "All"}})
        Assert.Contains(">Bake sale</a>", page)
    End Sub
End Class
