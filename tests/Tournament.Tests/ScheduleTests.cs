/*
 * Drives the tournament's schedule, stats and public pages as a user would: matches are added on
 * TeamSchedule.aspx, teams are chosen in a match's row, scores and player stats are saved through
 * the PlayersStats1 control on Stats.aspx, and WebForm1.aspx is read back. Match chains
 * Tourny.Team, AddMatch and Assign to build a ready match, and CleanUp deletes that match and its
 * teams at the end of the test. Every helper that posts first Gets its page, because Form and
 * Click use the fields, hidden state and URL of the page the Site last received. Unique names let
 * Tourny.Row pick out each test's rows among rows left by other tests.
 */
using System.Net;
using System.Text.RegularExpressions;
using Xunit;

[Collection("Tourny")]
public class ScheduleTests
{
    /// <summary>Adds a match on TeamSchedule.aspx and returns its MatchID.</summary>
    static string AddMatch(Site site, string name, string date)
    {
        site.Get("Tourny/TeamSchedule.aspx");
        var f = site.Form();
        f["Match"] = name; f["MDate"] = date; f["Venue"] = "Hall of " + name;
        site.Click("btnSave", f);
        // When the save fails, as with an unreadable date, Row returns null; the empty string
        // turns that into an empty MatchID instead of an exception.
        return Regex.Match(Tourny.Row(site.LastPage, name) ?? "", "MatchID=(\\d+)").Groups[1].Value;
    }

    /// <summary>Chooses the two teams of the match in its row on TeamSchedule.aspx and clicks update.</summary>
    static string Assign(Site site, string match, string one, string two)
    {
        site.Get("Tourny/TeamSchedule.aspx");
        var f = site.Form();
        var row = Tourny.Row(site.LastPage, match);
        // For each list, the team's numeric option value is posted under the list's full name,
        // which ends in $TeamA or $TeamB. If no option shows the team's text, an empty value is
        // posted.
        foreach (var (list, team) in new[] { ("TeamA", one), ("TeamB", two) })
        {
            var select = Regex.Match(row, $"<select name=\"([^\"]*\\${list})\".*?</select>", RegexOptions.Singleline);
            f[select.Groups[1].Value] = Regex.Match(select.Value, $"<option[^>]*value=\"(\\d+)\">{Regex.Escape(team)}</option>").Groups[1].Value;
        }
        // The form comes from the whole page, so the current choices of every row are posted with
        // this update, not just this match's.
        return site.Click("update", f);
    }

    /// <summary>
    /// Gives the text of the first option marked selected after the list's name in the row, or an
    /// empty string if none is found.
    /// </summary>
    static string Selected(string row, string list) =>
        Regex.Match(row, $"\\${list}\".*?<option selected=\"selected\"[^>]*>([^<]*)</option>", RegexOptions.Singleline).Groups[1].Value;

    static string DeleteMatch(Site site, string match)
    {
        site.Get("Tourny/TeamSchedule.aspx");
        return site.Click(Tourny.Button(Tourny.Row(site.LastPage, match), "Delete"), site.Form());
    }

    /// <summary>Two teams with players and a match between them; returns the MatchID.</summary>
    static string Match(Site site, string match, string one, string two)
    {
        Tourny.Team(site, one, "Ann " + one, "Bob " + one);
        Tourny.Team(site, two, "Cat " + two);
        // The date is fixed because these tests only need a match that exists, not a particular
        // order.
        var id = AddMatch(site, match, "2031-05-01 10:00");
        Assign(site, match, one, two);
        return id;
    }

    static void CleanUp(Site site, string match, params string[] teams)
    {
        DeleteMatch(site, match);
        foreach (var team in teams) Tourny.DeleteTeam(site, team);
    }

    [Fact]
    public void ScheduleAddsMatchesListsThemByDateAssignsTheTeamsAndDeletesAMatch()
    {
        var site = new Site();
        string one = Tourny.Unique("Home Team"), two = Tourny.Unique("Away Team");
        string late = Tourny.Unique("Final"), early = Tourny.Unique("Opener");
        Tourny.Team(site, one);
        Tourny.Team(site, two);
        var lateId = AddMatch(site, late, "2031-05-02 18:00");
        Assert.Contains("Saved", site.LastPage);
        AddMatch(site, early, "2031-05-01 10:00");
        // The late match was added first, yet the early one (2031-05-01 10:00 against 2031-05-02
        // 18:00) comes first in the page, so the listing is ordered by date and not by when
        // matches were added.
        Assert.True(site.LastPage.IndexOf(early) < site.LastPage.IndexOf(late));
        Assert.Contains("Hall of " + early, Tourny.Row(site.LastPage, early));

        Assert.Contains("Updated", Assign(site, early, one, two));
        var row = Tourny.Row(site.Get("Tourny/TeamSchedule.aspx"), early);
        Assert.Equal(one, Selected(row, "TeamA"));
        Assert.Equal(two, Selected(row, "TeamB"));

        // A match whose score was saved is deleted with its score.
        site.Get("Tourny/Stats.aspx?MatchID=" + lateId);
        var f = site.Form();
        // The score boxes belong to the PlayersStats1 control on Stats.aspx, so their posted names
        // carry its prefix.
        f["PlayersStats1$PointsA"] = "48"; f["PlayersStats1$PointsB"] = "55";
        Assert.Contains("Updated", site.Click("PlayersStats1$btnTeam", f));
        Assert.Contains("Deleted", DeleteMatch(site, late));
        Assert.Null(Tourny.Row(site.LastPage, late));
        // After the delete, Stats.aspx for the old MatchID shows no saved score: PointsB reads
        // empty, which is also what Value returns when the box is missing.
        Assert.Equal("", Tourny.Value(site.Get("Tourny/Stats.aspx?MatchID=" + lateId), "PointsB"));
        CleanUp(site, early, one, two);
    }

    [Fact]
    public void ScheduleAnswersBlankFieldsAndADateItCannotRead()
    {
        var site = new Site();
        site.Get("Tourny/TeamSchedule.aspx");
        var f = site.Form();
        // All three fields are posted blank so that each required message can be checked.
        f["Match"] = f["MDate"] = f["Venue"] = "";
        var page = site.Click("btnSave", f);
        Assert.Contains("Match is required", page);
        Assert.Contains("Date is required", page);
        Assert.Contains("Venue is required", page);

        var match = Tourny.Unique("Someday Match");
        AddMatch(site, match, "someday");
        // The unreadable date yields a page that shows FormatException, and no row for the match
        // is stored.
        Assert.Contains("FormatException", site.LastPage);
        Assert.Null(Tourny.Row(site.Get("Tourny/TeamSchedule.aspx"), match));
    }

    [Fact]
    public void StatsSaveTheScoreWinnerAndEachPlayersStatsForBothTeams()
    {
        var site = new Site();
        string one = Tourny.Unique("Stat One"), two = Tourny.Unique("Stat Two"), match = Tourny.Unique("Stat Match");
        var id = Match(site, match, one, two);

        var page = site.Get("Tourny/Stats.aspx?MatchID=" + id);
        Assert.Equal(one, Tourny.Value(page, "TeamA"));
        Assert.Equal(two, Tourny.Value(page, "TeamB"));
        Assert.Contains("Ann " + one, page);
        Assert.Contains("Cat " + two, page);

        var f = site.Form();
        f["PlayersStats1$PointsA"] = "50"; f["PlayersStats1$PointsB"] = "62";
        Assert.Contains("Updated", site.Click("PlayersStats1$btnTeam", f));
        // The form is read again from the reply, so PointsB keeps 62 and the hidden fields match
        // the latest page.
        f = site.Form();
        f["PlayersStats1$PointsA"] = "70"; // a corrected score is saved over the first
        Assert.Contains("Updated", site.Click("PlayersStats1$btnTeam", f));
        Assert.DoesNotContain("Exception", site.LastPage);

        f = site.Form();
        // Index 0 is the first row of each player grid, which is the first player of that team.
        f[Tourny.PlayerFields(site.LastPage, "GAttempA")[0]] = "12";
        f[Tourny.PlayerFields(site.LastPage, "PlayingA")[0]] = "31";
        f[Tourny.PlayerFields(site.LastPage, "ReboundsB")[0]] = "7";
        Assert.Contains("Updated", site.Click("PlayersStats1$btnPlayers", f));

        page = site.Get("Tourny/Stats.aspx?MatchID=" + id);
        Assert.Equal("70", Tourny.Value(page, "PointsA"));
        Assert.Equal("62", Tourny.Value(page, "PointsB"));
        Assert.Equal("12", Tourny.Value(page, "GAttempA"));
        Assert.Equal("31", Tourny.Value(page, "PlayingA"));
        Assert.Equal("7", Tourny.Value(page, "ReboundsB"));
        Assert.Contains("Ann " + one, page);
        // Two score saves still leave a single row for the match in the public schedule.
        Assert.Single(Regex.Matches(site.Get("Tourny/WebForm1.aspx"), $"<td>{Regex.Escape(match)}</td>")); // listed once
        CleanUp(site, match, one, two);
    }

    [Fact]
    public void StatsAnswerBlankPointsAndAStatThatIsNoNumber()
    {
        var site = new Site();
        string one = Tourny.Unique("Bad One"), two = Tourny.Unique("Bad Two"), match = Tourny.Unique("Bad Match");
        var id = Match(site, match, one, two);
        site.Get("Tourny/Stats.aspx?MatchID=" + id);

        var f = site.Form();
        f["PlayersStats1$PointsA"] = "";
        f["PlayersStats1$PointsB"] = "40";
        // A blank PointsA yields a page that shows FormatException, and the 40 for PointsB is not
        // stored either, as checked below.
        Assert.Contains("FormatException", site.Click("PlayersStats1$btnTeam", f));

        f = site.Form();
        f[Tourny.PlayerFields(site.LastPage, "GMade")[0]] = "ten";
        Assert.Contains("SqlException", site.Click("PlayersStats1$btnPlayers", f));
        var page = site.Get("Tourny/Stats.aspx?MatchID=" + id);
        // Neither failed save left anything behind: PointsB is still empty, and the team button
        // still reads Save.
        Assert.Equal("", Tourny.Value(page, "PointsB"));
        Assert.Equal("Save", Regex.Match(page, "name=\"PlayersStats1\\$btnTeam\" value=\"([^\"]*)\"").Groups[1].Value);
        CleanUp(site, match, one, two);
    }

    [Fact]
    public void PublicScheduleShowsThePointsAndTheWinner()
    {
        var site = new Site();
        string one = Tourny.Unique("Public One"), two = Tourny.Unique("Public Two"), match = Tourny.Unique("Public Match");
        var id = Match(site, match, one, two);
        var row = Tourny.Row(site.Get("Tourny/WebForm1.aspx"), match);
        Assert.Contains($"<td>{one}</td>", row); // no score yet: no points, no winner

        site.Get("Tourny/Stats.aspx?MatchID=" + id);
        var f = site.Form();
        f["PlayersStats1$PointsA"] = "48"; f["PlayersStats1$PointsB"] = "55";
        site.Click("PlayersStats1$btnTeam", f);
        row = Tourny.Row(site.Get("Tourny/WebForm1.aspx"), match);
        // Team two scored 55 against 48, so it is shown in green bold as the winner, in addition
        // to its plain name cell.
        Assert.Contains($"<font color='green'><b>{two}</b></font>", row);
        Assert.Contains("<td>48</td>", row);
        Assert.Contains("<td>55</td>", row);
        Assert.Contains($"<td>{two}</td>", row);
        CleanUp(site, match, one, two);
    }
}
