Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The link managers admins/linkmgr.aspx and admins/MgrLinks.aspx list, add, edit,
''' order and delete a page's children.</summary>
Public Class LinkManagerTests
    ''' <summary>The names in the grid's rows, in their order.</summary>
    Private Shared Function Names(page As String) As List(Of String)
        ' Group 1 is the cell right after the check box, which holds the row's name. The matches
        ' come in grid order.
        Return Regex.Matches(page, "chkSelect"" /></span></td><td>([^<]*)</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    Private Shared Function Check(page As String, name As String) As String
        ' Returns the control name of the check box in the row whose next cell equals name
        ' exactly, or an empty string when there is no such row.
        Return Regex.Match(page, "name=""(DG_Links\$ctl\d+\$chkSelect)"" /></span></td><td>" & name & "</td>").Groups(1).Value
    End Function

    ''' <summary>Adds a row from the footer of the page shown last.</summary>
    Private Shared Function Add(admin As Site, name As String, url As String, type As String, Optional menu As Boolean = False) As String
        ' The footer's control prefix (DG_Links$ctlNN$) is read from the page, so the page shown
        ' last must be the grid with its insert row.
        Dim footer = Regex.Match(admin.LastPage, "name=""(DG_Links\$ctl\d+\$)txtNewLinkName""").Groups(1).Value
        Dim values = Fields(footer & "txtNewLinkName", name, footer & "txtNewURL", url, footer & "drpNewType", type)
        ' chkMenu is posted only when wanted; a box left out of the post counts as unchecked.
        If menu Then values(footer & "chkMenu") = "on"
        Return admin.Click(footer & "btnInsert", values)
    End Function

    ''' <summary>Opens a row for editing, fills its name, address and type (and the given boxes) and saves.</summary>
    Private Shared Function Edit(admin As Site, name As String, newName As String, url As String, type As String, ParamArray boxes As String()) As String
        ' Clicks the Edit link of the row whose cell reads exactly name. The returned page shows
        ' that row's edit fields.
        Dim page = PostBack(admin, Target(admin.LastPage, "Edit", ">" & name & "<"))
        Dim row = Regex.Match(page, "name=""(DG_Links\$ctl\d+\$)txtLinkName""").Groups(1).Value
        Dim values = Fields(row & "txtLinkName", newName, row & "txtEditURL", url, row & "drpType", type)
        For Each box In boxes
            ' Each extra box name is posted as checked; boxes not named stay unchecked.
            values(row & box) = "on"
        Next
        Return PostBack(admin, Target(page, "Update"), values)
    End Function

    ''' <summary>
    ''' Builds a child list under a new parent page, then checks adding, the address rule, the shown
    ''' form of addresses, reordering, editing and deleting, including a page that has children of
    ''' its own.
    ''' </summary>
    <Fact>
    Public Sub TheLinkManagerAddsEditsMovesAndDeletesAPagesChildren()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim tag = Site.Unique("l")
        Dim parent = NewPage(admin, "42", tag)
        ' A page without children opens with an empty list.
        Dim page = admin.GetPage("admins/linkmgr.aspx?ID=" & parent)
        Assert.Equal(Net.HttpStatusCode.OK, admin.Status)
        Assert.Empty(Names(page))
        Add(admin, tag & "a", "", "Internal")
        Add(admin, tag & "b", "HTTP://Example.ORG/Path", "External")
        ' An outside link needs an address.
        Add(admin, tag & "x", "", "External")
        Add(admin, tag & "c", "", "Internal", True)
        page = admin.GetPage("admins/linkmgr.aspx?ID=" & parent)
        Assert.Equal({tag & "a", tag & "b", tag & "c"}, Names(page))
        ' An internal link shows "-" as its address. The last column shows the menu box.
        Assert.Contains(tag & "a</td><td>-</td><td>Internal</td><td>False</td>", page)
        Assert.Contains(tag & "b</td><td>example.org/path</td><td>External</td><td>False</td>", page)
        Assert.Contains(tag & "c</td><td>-</td><td>Internal</td><td>True</td>", page)

        ' Up and Down swap a row with its neighbour, and the order holds on the next visit.
        PostBack(admin, Target(page, "Down", ">" & tag & "a<"))
        page = PostBack(admin, Target(admin.LastPage, "Up", ">" & tag & "c<"))
        Assert.Equal({tag & "b", tag & "c", tag & "a"}, Names(page))
        Assert.Equal({tag & "b", tag & "c", tag & "a"}, Names(admin.GetPage("admins/linkmgr.aspx?ID=" & parent)))

        page = Edit(admin, tag & "b", tag & "b2", "http://Example.ORG/New", "External", "chkNewWindow", "chkNewMenu")
        ' With chkNewMenu checked, the last column now shows True.
        Assert.Contains(tag & "b2</td><td>example.org/new</td><td>External</td><td>True</td>", page)
        page = PostBack(admin, Target(page, "Delete", ">" & tag & "a<"))
        Assert.Equal({tag & "b2", tag & "c"}, Names(page))

        ' Of the checked rows, a page with children stays.
        NewPage(admin, Regex.Match(page, "<span title=""(\d+)""><input[^>]*chkSelect"" /></span></td><td>" & tag & "c<").Groups(1).Value, tag & "child")
        admin.GetPage("admins/linkmgr.aspx?ID=" & parent)
        ' Both b2 and c are checked. Only b2 is deleted, because c now has a child page.
        page = admin.Click("delselected", Fields(Check(admin.LastPage, tag & "b2"), "on", Check(admin.LastPage, tag & "c"), "on"))
        Assert.Equal({tag & "c"}, Names(page))
        Assert.Contains("Some of the pages cannot be deleted, as they have one or more child page records!", page)
    End Sub

    <Fact>
    Public Sub MgrLinksPagesSortsEditsAndDeletesTheCheckedLinks()
        Dim admin = LoginTests.LogIn("admin", "admin")
        Dim tag = Site.Unique("m")
        Dim parent = NewPage(admin, "42", tag)
        admin.GetPage("admins/MgrLinks.aspx?ID=" & parent)
        For i = 0 To 10
            ' Names end in two digits, 00 to 10, so their text order equals their number order.
            Add(admin, tag & i.ToString("00"), "www.link" & i & ".example", "External")
        Next
        ' An internal link needs no address.
        Add(admin, tag & "none", "", "Internal")
        Dim page = admin.GetPage("admins/MgrLinks.aspx?ID=" & parent)
        Dim all = Enumerable.Range(0, 11).Select(Function(i) tag & i.ToString("00")).Append(tag & "none").ToList()
        ' Twelve rows: page one holds 00 to 09, and page two holds 10 and "none".
        Assert.Equal(all.Take(10), Names(page))
        page = PostBack(admin, Target(page, "&gt;"))
        Assert.Equal(all.Skip(10), Names(page))

        ' Each click on a heading turns the order round.
        page = PostBack(admin, Target(page, "Name"))
        ' The first click on Name leaves page two as it was, because the list was already in
        ' ascending name order. The second click reverses it.
        Assert.Equal(all.Skip(10), Names(page))
        page = PostBack(admin, Target(page, "Name"))
        Assert.Equal(Enumerable.Reverse(all).Skip(10), Names(page))
        page = PostBack(admin, Target(page, "&lt;"))
        ' Page one of the reversed order starts with "none", then 10 down to 02.
        Assert.Equal(Enumerable.Reverse(all).Take(10), Names(page))

        page = Edit(admin, tag & "10", tag & "ten", "HTTP://Ten.Example", "External")
        Assert.Contains(tag & "ten</td><td>ten.example</td>", page)
        page = PostBack(admin, Target(page, "Delete", ">" & tag & "09<"))
        ' Row 09 is removed with its own Delete link. Rows 08 and 07 are removed together as
        ' checked rows.
        page = admin.Click("delselected", Fields(Check(page, tag & "08"), "on", Check(page, tag & "07"), "on"))
        Dim left = Names(admin.GetPage("admins/MgrLinks.aspx?ID=" & parent))
        ' On a fresh visit the renamed row keeps its place after 06, even though "ten" would sort
        ' after "none" by name.
        Assert.Equal({tag & "00", tag & "01", tag & "02", tag & "03", tag & "04", tag & "05", tag & "06", tag & "ten", tag & "none"}, left)
    End Sub
End Class
