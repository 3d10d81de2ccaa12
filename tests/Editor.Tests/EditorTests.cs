/*
 * Drives the site over HTTP as a logged-in teacher and checks the assignment page's editor and its
 * file manager by scraping the returned HTML and posting WebForms postbacks. Teacher logs in and
 * opens the assignment page, which puts the settings the file manager needs into the session. The
 * tests then find grid rows with regexes over LastPage and post their __EVENTTARGET names. Folder
 * tests create a uniquely named folder with NewFolder, work inside it, then go up and delete it.
 * The last test checks the refusals: no session, a file type that is not served, and a folder name
 * that leaves the upload directory.
 */
using System.Net;
using System.Text.RegularExpressions;
using Xunit;

/// <summary>The editor in the teachers' assignment page, and its file manager (FileManager.aspx).</summary>
public class EditorTests
{
    /// <summary>
    /// Opens the file manager for the editor's image-source box; tests append a path to value, as
    /// in FileManager + "/Uploads/x/photo.gif".
    /// </summary>
    const string FileManager = "FileManager.aspx?TextBoxID=EWE_imgsrc&value=";
    /// <summary>
    /// Small image bytes uploaded under every file name in these tests, notes.txt included.
    /// </summary>
    static readonly byte[] Gif = Convert.FromBase64String("R0lGODlhAQABAIAAAAAAAP///yH5BAEAAAAALAAAAAABAAEAAAIBRAA7");

    /// <summary>A teacher who has the assignment page open: the editor's picker put its settings in the session.</summary>
    static Site Teacher()
    {
        var site = new Site();
        site.Get("admins/Login.aspx");
        site.Click("btnLogin", new Dictionary<string, string> { ["txtUserName"] = "teacher", ["txtPassword"] = "teacher" });
        // Without this visit the file manager answers with its missing-session message, as the
        // last test shows.
        site.Get("Teachers/ClassAssignment.aspx");
        return site;
    }

    /// <summary>Clicks a control (lbFileName, imbDel, imbRen, ...) in the file manager's row of the named file or folder.</summary>
    static string ClickRow(Site site, string name, string control, Dictionary<string, string> fields = null)
    {
        // Gets the row's ctl id from the lbFileName postback link whose text is exactly the name;
        // for a link under dgFSList$ctl03$ it gives "ctl03". The name is escaped so dots and
        // apostrophes match literally, and &#39; is the HTML-encoded quote.
        var row = Regex.Match(site.LastPage, @"dgFSList\$(ctl\d+)\$lbFileName&#39;,&#39;&#39;\)"">" + Regex.Escape(name) + "</a>").Groups[1].Value;
        // Empty means no row with that name is shown on the current grid page.
        Assert.NotEqual("", row);
        // Copies the caller's fields and adds the target, such as dgFSList$ctl03$imbDel.
        var all = new Dictionary<string, string>(fields ?? new()) { ["__EVENTTARGET"] = $"dgFSList${row}${control}" };
        return site.Post(all);
    }

    /// <summary>
    /// Names come in page order and cover only the rows rendered on the current page.
    /// </summary>
    static List<string> Names(Site site) =>
        Regex.Matches(site.LastPage, @"\$lbFileName&#39;,&#39;&#39;\)"">([^<]*)</a>").Select(m => m.Groups[1].Value).ToList();

    /// <summary>
    /// Returns an empty string when no pager link with that number is rendered.
    /// </summary>
    static string Page(Site site, int number) =>
        Regex.Match(site.LastPage, @"__doPostBack\(&#39;(dgFSList\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">" + number + "</a>").Groups[1].Value;

    static string NewFolder(Site site)
    {
        // Eight hex characters of a new Guid keep the folders of separate runs apart.
        var dir = "t" + Guid.NewGuid().ToString("N")[..8];
        // Image buttons post their click point as .x and .y.
        site.Upload(new Dictionary<string, string> { ["NewFolderText"] = dir, ["ibNewFolder.x"] = "1", ["ibNewFolder.y"] = "1" });
        Assert.Contains(dir, Names(site));
        return dir;
    }

    [Fact]
    public void EditorShowsItsToolbarAndKeepsTheTypedHtml()
    {
        var site = Teacher();
        var images = Regex.Matches(site.LastPage, "src=['\"](/images/[^'\"]+)['\"]").Select(m => m.Groups[1].Value).Distinct().ToList();
        Assert.True(images.Count > 40);
        // Kept because the image requests below replace LastPage.
        var page = site.LastPage;
        foreach (var image in images)
        {
            site.Get(image);
            Assert.Equal(HttpStatusCode.OK, site.Status);
        }
        Assert.Contains("window.open('/FileManager.aspx?TextBoxID=EWE_imgsrc&value='", page);

        // Posted HTML passes request validation and comes back in the editor when the page is shown again.
        site.Get("Teachers/ClassAssignment.aspx");
        // The empty title fails validation, so the page returns with the posted HTML still in the
        // editor.
        page = site.Post(new Dictionary<string, string> { ["EWEHTMLCONTENT"] = "<p>Say <b>hi</b></p>", ["txtTitle"] = "", ["btnNewAssignment"] = "Save" });
        Assert.Contains("Assignment Title was not entered!", page);
        Assert.Contains("<p>Say <b>hi</b></p></div>", page);
    }

    [Fact]
    public void FileManagerUploadsRenamesAndHandsThePickedImageToTheEditor()
    {
        var site = Teacher();
        site.Get(FileManager);
        var dir = NewFolder(site);
        ClickRow(site, dir, "lbFileName");
        Assert.Contains($"<b>{dir}/</b> directory.", site.LastPage);
        // The upload lands in the folder opened by the click above, so it then holds only pic.gif.
        site.Upload(new Dictionary<string, string> { ["ibUpload.x"] = "1", ["ibUpload.y"] = "1" }, ("fileToUpload", "pic.gif", Gif));
        Assert.Equal(new[] { "pic.gif" }, Names(site));
        Assert.Contains($"ShowDetails(&#39;/Uploads/{dir}/pic.gif&#39;", site.LastPage);

        ClickRow(site, "pic.gif", "imbRen");
        // Rename puts the row into edit mode; the text box and update link names are read from
        // that page.
        var box = Regex.Match(site.LastPage, "name=\"(dgFSList\\$ctl\\d+\\$txtNewName)\"").Groups[1].Value;
        var update = Regex.Match(site.LastPage, @"__doPostBack\(&#39;(dgFSList\$ctl\d+\$lbUpdate)&#39;").Groups[1].Value;
        site.Post(new Dictionary<string, string> { [box] = "photo.gif", ["__EVENTTARGET"] = update });
        Assert.Equal(new[] { "photo.gif" }, Names(site));

        // Clicking a file name returns script that writes its URL into the calling window's
        // EWE_imgsrc box.
        var page = ClickRow(site, "photo.gif", "lbFileName");
        Assert.Contains($"vItem = vCallerDocument.getElementById('EWE_imgsrc');\n  vItem.value = '/Uploads/{dir}/photo.gif';", page);
        site.Get($"Uploads/{dir}/photo.gif");
        Assert.Equal(HttpStatusCode.OK, site.Status);

        // Opening with a value path inside the folder lists that folder, which is why the next
        // click finds photo.gif.
        site.Get(FileManager + $"/Uploads/{dir}/photo.gif");
        ClickRow(site, "photo.gif", "imbDel");
        Assert.Empty(Names(site));

        // An apostrophe in the name must not end the script's string.
        site.Upload(new Dictionary<string, string> { ["ibUpload.x"] = "1", ["ibUpload.y"] = "1" }, ("fileToUpload", "Ann's.gif", Gif));
        // The apostrophe is backslash-escaped inside the script string, then HTML-encoded.
        Assert.Contains($"ShowDetails(&#39;/Uploads/{dir}/Ann\\&#39;s.gif&#39;, &#39;Ann\\&#39;s.gif&#39;", site.LastPage);
        Assert.Contains($"vItem.value = '/Uploads/{dir}/Ann\\'s.gif';", ClickRow(site, "Ann's.gif", "lbFileName"));
        // x.gif need not exist; the listing still opens in that folder, as the next click shows.
        site.Get(FileManager + $"/Uploads/{dir}/x.gif");
        ClickRow(site, "Ann's.gif", "imbDel");
        Assert.Empty(Names(site));
        // Goes up to the parent folder, where the test folder's row can be deleted.
        site.Post(new Dictionary<string, string> { ["UpBtn.x"] = "1", ["UpBtn.y"] = "1" });
        ClickRow(site, dir, "imbDel");
        Assert.DoesNotContain(dir, Names(site));
    }

    [Fact]
    public void FileManagerPagesAndSortsAFolder()
    {
        var site = Teacher();
        site.Get(FileManager);
        var dir = NewFolder(site);
        ClickRow(site, dir, "lbFileName");
        for (var i = 1; i <= 11; i++)
            site.Upload(new Dictionary<string, string> { ["ibUpload.x"] = "1", ["ibUpload.y"] = "1" }, ("fileToUpload", $"a{i:00}.gif", Gif));
        // Ten rows per page, newest name first: page 1 is a11 to a02, and page 2 holds only a01.
        var all = Enumerable.Range(1, 11).Select(i => $"a{i:00}.gif").Reverse().ToList();
        Assert.Equal(all.Take(10), Names(site));
        site.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = Page(site, 2) });
        Assert.Equal(new[] { "a01.gif" }, Names(site));
        // The first header sort link reverses the order while staying on page 2, so a11 is now the
        // only row there.
        site.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = "dgFSList$ctl01$ctl01" });
        Assert.Equal(new[] { "a11.gif" }, Names(site));

        site.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = Page(site, 1) });
        site.Post(new Dictionary<string, string> { ["UpBtn.x"] = "1", ["UpBtn.y"] = "1" });
        ClickRow(site, dir, "imbDel");
        Assert.DoesNotContain(dir, Names(site));
    }

    [Fact]
    public void FileManagerKeepsToItsRules()
    {
        // A new Site has no login and no session settings, so no grid rows are rendered.
        var page = new Site().Get(FileManager);
        Assert.Contains("Msg +='Sorry, cannot get necessary session data.\\n';", page);
        Assert.DoesNotContain("lbFileName", page);

        var site = Teacher();
        site.Get(FileManager);
        site.Upload(new Dictionary<string, string> { ["ibUpload.x"] = "1", ["ibUpload.y"] = "1" }, ("fileToUpload", "notes.txt", Gif));
        Assert.Contains("Sorry, this file type is not served.", site.LastPage);
        Assert.DoesNotContain("notes.txt", Names(site));

        site.Get(FileManager);
        site.Upload(new Dictionary<string, string> { ["NewFolderText"] = "../outside", ["ibNewFolder.x"] = "1", ["ibNewFolder.y"] = "1" });
        Assert.Contains("The folder name must not point outside the upload directory", site.LastPage);
        // Checks on disk, relative to the test's output directory, that no outside folder was
        // created.
        Assert.False(Directory.Exists(Path.Combine(AppContext.BaseDirectory, "../../../../../GalraRen/src/outside")));
    }
}
