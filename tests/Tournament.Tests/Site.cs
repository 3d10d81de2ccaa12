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

    /// <summary>The fields a browser would post from the last page as it stands: inputs other than
    /// buttons (check boxes and radios only when checked), the selected (or first) option of each
    /// list and text areas. Change some and hand them to Click or Post.</summary>
    public Dictionary<string, string> Form()
    {
        const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        static string Attr(string tag, string name)
        {
            var m = Regex.Match(tag, $"\\s{name}=\"([^\"]*)\"", RegexOptions.IgnoreCase);
            return m.Success ? WebUtility.HtmlDecode(m.Groups[1].Value) : null;
        }
        var values = new Dictionary<string, string>();
        foreach (Match m in Regex.Matches(LastPage, "<input[^>]*>", I))
        {
            string type = (Attr(m.Value, "type") ?? "text").ToLowerInvariant(), name = Attr(m.Value, "name");
            bool box = type is "checkbox" or "radio";
            if (name == null || type is "submit" or "button" or "image" or "reset" or "file"
                || (box && !Regex.IsMatch(m.Value, "\\schecked", I))) continue;
            values[name] = Attr(m.Value, "value") ?? (box ? "on" : "");
        }
        foreach (Match m in Regex.Matches(LastPage, "(<select[^>]*>)(.*?)</select>", I))
        {
            var options = Regex.Matches(m.Groups[2].Value, "<option[^>]*>", I);
            var chosen = options.FirstOrDefault(o => Regex.IsMatch(o.Value, "\\sselected", I)) ?? options.FirstOrDefault();
            if (Attr(m.Groups[1].Value, "name") is string name && chosen != null) values[name] = Attr(chosen.Value, "value") ?? "";
        }
        foreach (Match m in Regex.Matches(LastPage, "(<textarea[^>]*>)(.*?)</textarea>", I))
            if (Attr(m.Groups[1].Value, "name") is string name) values[name] = WebUtility.HtmlDecode(m.Groups[2].Value);
        return values;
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
