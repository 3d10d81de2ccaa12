using System.Net;
using System.Text.RegularExpressions;

/// <summary>
/// A visitor of the started applications: keeps its cookies and posts forms back with the hidden
/// fields (__VIEWSTATE, __EVENTVALIDATION, ...) read from the page it last got.
/// </summary>
public class Site
{
    public const string Root = "http://127.0.0.1:8080/";
    readonly HttpClient client;
    public string LastUrl, LastPage, Location;
    public HttpStatusCode Status;

    public Site(bool followRedirects = true)
    {
        var handler = new HttpClientHandler { CookieContainer = new CookieContainer(), AllowAutoRedirect = followRedirects };
        client = new HttpClient(handler) { BaseAddress = new Uri(Root) };
    }

    public string Get(string url) => Keep(client.GetAsync(url).Result);

    /// <summary>Posts the last page's form with its hidden fields and the given fields.</summary>
    public string Post(IDictionary<string, string> fields, string url = null)
    {
        var values = new Dictionary<string, string>();
        foreach (Match m in Regex.Matches(LastPage, "<input[^>]*type=\"hidden\"[^>]*>", RegexOptions.IgnoreCase))
            values[Regex.Match(m.Value, "name=\"([^\"]*)\"").Groups[1].Value] =
                WebUtility.HtmlDecode(Regex.Match(m.Value, "value=\"([^\"]*)\"").Groups[1].Value);
        foreach (var kv in fields) values[kv.Key] = kv.Value;
        return Keep(client.PostAsync(url ?? LastUrl, new FormUrlEncodedContent(values)).Result);
    }

    /// <summary>Posts the last page back as a click on the named button.</summary>
    public string Click(string button, IDictionary<string, string> fields = null)
    {
        var all = new Dictionary<string, string>(fields ?? new Dictionary<string, string>()) { [button] = "x" };
        return Post(all);
    }

    /// <summary>Posts the last page's form as multipart data with the given fields and files (field name, file name, content).</summary>
    public string Upload(IDictionary<string, string> fields, params (string field, string name, byte[] data)[] files)
    {
        var content = new MultipartFormDataContent();
        foreach (Match m in Regex.Matches(LastPage, "<input[^>]*type=\"hidden\"[^>]*>", RegexOptions.IgnoreCase))
        {
            var name = Regex.Match(m.Value, "name=\"([^\"]*)\"").Groups[1].Value;
            if (!fields.ContainsKey(name))
                content.Add(new StringContent(WebUtility.HtmlDecode(Regex.Match(m.Value, "value=\"([^\"]*)\"").Groups[1].Value)), name);
        }
        foreach (var kv in fields) content.Add(new StringContent(kv.Value), kv.Key);
        foreach (var f in files) content.Add(new ByteArrayContent(f.data), f.field, f.name);
        return Keep(client.PostAsync(LastUrl, content).Result);
    }

    string Keep(HttpResponseMessage response)
    {
        LastUrl = response.RequestMessage.RequestUri.PathAndQuery;
        LastPage = response.Content.ReadAsStringAsync().Result;
        Status = response.StatusCode;
        Location = response.Headers.Location?.ToString();
        return LastPage;
    }
}
