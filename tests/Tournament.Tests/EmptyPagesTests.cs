/*
 * Loads Stats.aspx and WebForm1.aspx with no data in the request and checks that each answers with
 * status OK and shows its own heading.
 */
using Xunit;

public class EmptyPagesTests
{
    [Theory]
    [InlineData("Tourny/Stats.aspx", "<h1>Stats</h1>")]
    [InlineData("Tourny/WebForm1.aspx", "<h1>Tournament</h1>")]
    public void EmptyPageLoadsInTheTournamentApplication(string url, string heading)
    {
        var site = new Site();
        Assert.Contains(heading, site.Get(url));
        Assert.Equal(System.Net.HttpStatusCode.OK, site.Status);
    }
}
