using System.Net;
using System.Text.RegularExpressions;
using Xunit;

/// <summary>What the tournament tests do on the pages, as a user would. The tests that change the
/// teams and the schedule run one after another: the team and schedule pages post every row.</summary>
[CollectionDefinition("Tourny", DisableParallelization = true)]
public static class Tourny
{
    public static string Unique(string name) => name + " " + Guid.NewGuid().ToString("N")[..8];

    /// <summary>Fills the sign-up form on the page open in the site (its fields start with prefix)
    /// with a team of that school and those players, and clicks its button.</summary>
    public static string SignUp(Site site, string school, string prefix = "", params string[] players)
    {
        var f = site.Form();
        f[prefix + "SchoolName"] = school; f[prefix + "Coach"] = "Coach of " + school; f[prefix + "Grade"] = "7";
        f[prefix + "City"] = "Galway"; f[prefix + "Email"] = Guid.NewGuid().ToString("N")[..10] + "@example.org";
        f[prefix + "Password"] = f[prefix + "ConfirmPassword"] = "pw"; f[prefix + "Signature"] = "signed";
        var names = PlayerFields(site.LastPage, "PName");
        for (int i = 0; i < players.Length; i++) f[names[i]] = players[i];
        return site.Click(prefix + "Button2", f);
    }

    /// <summary>Names of the text boxes with that ID in the rows of a grid, top to bottom.</summary>
    public static List<string> PlayerFields(string page, string id) =>
        Regex.Matches(page, $"name=\"([^\"]*\\${id})\"").Select(m => m.Groups[1].Value).ToList();

    /// <summary>The table row that shows the text as the content of a cell or link, or null.</summary>
    public static string Row(string page, string text) =>
        Regex.Matches(page, "<tr[^>]*>.*?</tr>", RegexOptions.Singleline).Select(m => m.Value)
            .FirstOrDefault(r => r.Contains(">" + WebUtility.HtmlEncode(text) + "<"));

    /// <summary>The value of the text box whose name ends with that ID in the page or row.</summary>
    public static string Value(string html, string id) =>
        WebUtility.HtmlDecode(Regex.Match(Regex.Match(html, $"<input[^>]*name=\"[^\"]*\\b{id}\"[^>]*>").Value, "value=\"([^\"]*)\"").Groups[1].Value);

    /// <summary>The name of the button with that caption in the row.</summary>
    public static string Button(string row, string caption) =>
        Regex.Match(row, $"<input[^>]*name=\"([^\"]*)\"[^>]*value=\"{caption}\"").Groups[1].Value;

    /// <summary>Signs a team up on CoachSignUp.aspx and gives it its label on TeamListing.aspx;
    /// returns its CoachID.</summary>
    public static string Team(Site site, string label, params string[] players)
    {
        site.Get("Tourny/CoachSignUp.aspx");
        SignUp(site, label, "", players);
        site.Get("Tourny/TeamListing.aspx");
        var f = site.Form();
        var row = Row(site.LastPage, label);
        f[Regex.Match(row, "name=\"([^\"]*TeamLabel)\"").Groups[1].Value] = label;
        site.Click("Save", f);
        return Regex.Match(row, "CoachID=(\\d+)").Groups[1].Value;
    }

    /// <summary>Deletes the team shown with that text on TeamListing.aspx.</summary>
    public static string DeleteTeam(Site site, string text)
    {
        site.Get("Tourny/TeamListing.aspx");
        return site.Click(Button(Row(site.LastPage, text), "Delete"), site.Form());
    }
}

[Collection("Tourny")]
public class CoachSignUpTests
{
    [Theory]
    [InlineData("Tourny/CoachSignUp.aspx", "", "")]
    [InlineData("Tourny/WebForm1.aspx", "CoachSignUp11$", "school")] // the user control labels the team with its school
    public void CoachRegistersATeamWithPlayersAndUpdatesItInTheSameVisit(string url, string prefix, string label)
    {
        var site = new Site();
        var school = Tourny.Unique("Signup School");
        site.Get(url);
        Assert.Contains("Record Saved", Tourny.SignUp(site, school, prefix, "Ann Player", "Bea Player"));
        Assert.Contains("value=\"Update\"", site.LastPage);

        var f = site.Form();
        f[prefix + "Grade"] = "8";
        f[prefix + "Password"] = f[prefix + "ConfirmPassword"] = "pw"; // the password boxes come back empty
        f[Tourny.PlayerFields(site.LastPage, "PName")[1]] = "Bea Changed";
        Assert.Contains("Record Updated", site.Click(prefix + "Button2", f));

        // Another coach who types this team's e-mail, without its password, changes nothing of it.
        var other = new Site();
        other.Get(url);
        Tourny.SignUp(other, school + " other", prefix);
        var g = other.Form();
        g[prefix + "Email"] = Tourny.Value(site.LastPage, "Email");
        g[prefix + "Password"] = g[prefix + "ConfirmPassword"] = "other";
        Assert.Contains("Record not found or password does not match", other.Click(prefix + "Button2", g));
        Tourny.DeleteTeam(site, school + " other");

        var row = Tourny.Row(site.Get("Tourny/TeamListing.aspx"), school);
        Assert.Contains("<td>8</td>", row);
        Assert.Equal(label == "" ? "" : school, Tourny.Value(row, "TeamLabel"));
        var edit = site.Get("Tourny/" + WebUtility.HtmlDecode(Regex.Match(row, "href=\"([^\"]*)\"").Groups[1].Value));
        Assert.Contains("Ann Player", edit);
        Assert.Contains("Bea Changed", edit);
        Assert.DoesNotContain("Bea Player", edit);
        Tourny.DeleteTeam(site, school);
    }

    [Fact]
    public void SignUpShowsTheMessagesOfItsValidatorsForBlankAndWrongFields()
    {
        var site = new Site();
        var coach = Tourny.Unique("Careless Coach");
        site.Get("Tourny/CoachSignUp.aspx");
        var f = site.Form();
        f["Coach"] = coach; f["Email"] = "not-an-address"; f["Password"] = "a"; f["ConfirmPassword"] = "b";
        var page = site.Click("Button2", f);
        Assert.Contains("School name is required", page);
        Assert.Contains("E-mail is not valid", page);
        Assert.Contains("The passwords differ", page);
        Assert.DoesNotContain("Coach is required", page);
        Tourny.DeleteTeam(site, coach); // the page's code saves what the browser's validation would stop
    }

    [Fact]
    public void EditCoachLoadsACoachWithPlayersAndUpdatesThem()
    {
        var site = new Site();
        var school = Tourny.Unique("Edit School");
        var id = Tourny.Team(site, school, "Cid Player");

        var page = site.Get("Tourny/EditCoach.aspx?CoachID=" + id);
        Assert.Equal(school, Tourny.Value(page, "SchoolName"));
        Assert.Equal("Cid Player", Tourny.Value(page, "PName"));
        var f = site.Form();
        f["City"] = "Sligo";
        f["Password"] = f["ConfirmPassword"] = "new pw";
        f[Tourny.PlayerFields(page, "PName")[0]] = "Cid Renamed";
        Assert.Contains("Updated", site.Click("Button2", f));

        page = site.Get("Tourny/EditCoach.aspx?CoachID=" + id);
        Assert.Equal("Sligo", Tourny.Value(page, "City"));
        Assert.Equal("new pw", Tourny.Value(page, "Password"));
        Assert.Equal("Cid Renamed", Tourny.Value(page, "PName"));
        Assert.Single(Regex.Matches(site.Get("Tourny/TeamListing.aspx"), $">{Regex.Escape(school)}</a>")); // no second coach
        Tourny.DeleteTeam(site, school);
    }

    [Fact]
    public void EditCoachWithoutACoachAddsANewOne()
    {
        var site = new Site();
        var school = Tourny.Unique("New School");
        Assert.Contains("value=\"Save\"", site.Get("Tourny/EditCoach.aspx"));
        Assert.Contains("Record Saved", Tourny.SignUp(site, school));
        Assert.NotNull(Tourny.Row(site.Get("Tourny/TeamListing.aspx"), school));
        Tourny.DeleteTeam(site, school);
    }

    [Fact]
    public void TeamListingSavesLabelsAndDeletesATeamWithItsPlayers()
    {
        var site = new Site();
        string one = Tourny.Unique("Listed One"), two = Tourny.Unique("Listed Two");
        Tourny.Team(site, one);
        var id = Tourny.Team(site, two, "Dee Player");
        Assert.Contains("Updated", site.LastPage);
        var list = site.Get("Tourny/TeamListing.aspx");
        Assert.Equal(one, Tourny.Value(Tourny.Row(list, one), "TeamLabel"));
        Assert.Equal(two, Tourny.Value(Tourny.Row(list, two), "TeamLabel"));

        Assert.Contains("Deleted", Tourny.DeleteTeam(site, two));
        Assert.Null(Tourny.Row(site.LastPage, two));
        Assert.NotNull(Tourny.Row(site.LastPage, one));
        Assert.DoesNotContain("Dee Player", site.Get("Tourny/EditCoach.aspx?CoachID=" + id));
        Tourny.DeleteTeam(site, one);
    }
}
