Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' A visitor of the started site: keeps its cookies (the session) and posts forms back with the
''' hidden fields (__VIEWSTATE, __EVENTVALIDATION, ...) read from the page it last got.
''' </summary>
Public Class Site
    Public Const Root As String = "http://127.0.0.1:8080/"
    Private ReadOnly client As HttpClient
    Public Property LastUrl As String
    Public Property LastPage As String

    Public Sub New(Optional followRedirects As Boolean = True)
        Dim handler As New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = followRedirects}
        client = New HttpClient(handler) With {.BaseAddress = New Uri(Root)}
    End Sub

    Public Function GetPage(url As String) As String
        Return Keep(client.GetAsync(url).Result)
    End Function

    ''' <summary>Posts the last page's form with its hidden fields and the given fields.</summary>
    Public Function Post(fields As IDictionary(Of String, String), Optional url As String = Nothing) As String
        Dim values As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(LastPage, "<input[^>]*type=""hidden""[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            values(name) = WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        For Each kv In fields
            values(kv.Key) = kv.Value
        Next
        Return Keep(client.PostAsync(If(url, LastUrl), New FormUrlEncodedContent(values)).Result)
    End Function

    ''' <summary>Posts the last page back as a click on the named button.</summary>
    Public Function Click(button As String, Optional fields As IDictionary(Of String, String) = Nothing) As String
        Dim all As New Dictionary(Of String, String)
        If fields IsNot Nothing Then
            For Each kv In fields
                all(kv.Key) = kv.Value
            Next
        End If
        all(button) = "x"
        Return Post(all)
    End Function

    ''' <summary>Posts the last page's form as multipart data with the given fields and files (field name, file name, content).</summary>
    Public Function Upload(fields As IDictionary(Of String, String), files As IEnumerable(Of Tuple(Of String, String, Byte()))) As String
        Dim content As New MultipartFormDataContent()
        For Each m As Match In Regex.Matches(LastPage, "<input[^>]*type=""hidden""[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            If Not fields.ContainsKey(name) Then content.Add(New StringContent(WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)), name)
        Next
        For Each kv In fields
            content.Add(New StringContent(kv.Value), kv.Key)
        Next
        For Each f In files
            ' As a browser does, each file goes with a content type (pictures by their extension).
            Dim part As New ByteArrayContent(f.Item3)
            Dim extension = IO.Path.GetExtension(f.Item2).ToLowerInvariant()
            part.Headers.ContentType = New Headers.MediaTypeHeaderValue(If(extension = ".gif", "image/gif", If(extension = ".png", "image/png", If(extension = ".jpg", "image/jpeg", "application/octet-stream"))))
            content.Add(part, f.Item1, f.Item2)
        Next
        ' As a browser does, the page's other file inputs go along empty (file name "").
        For Each m As Match In Regex.Matches(LastPage, "<input[^>]*type=""file""[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            If files.Any(Function(f) f.Item1 = name) Then Continue For
            Dim empty As New ByteArrayContent(New Byte() {})
            empty.Headers.ContentDisposition = New Headers.ContentDispositionHeaderValue("form-data") With {.Name = """" & name & """", .FileName = """"""}
            content.Add(empty)
        Next
        Return Keep(client.PostAsync(LastUrl, content).Result)
    End Function

    Public Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>Runs SQL on the site's database through the mariadb client and returns what it prints (tab-separated rows).</summary>
    Public Shared Function Sql(statement As String) As String
        Dim socket = IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", ".run", "mysqld.sock")
        Dim info As New Diagnostics.ProcessStartInfo("mariadb", {"--socket=" & socket, "-uroot", "-N", "-B", "galraren", "-e", statement}) With {.RedirectStandardOutput = True}
        Using p = Diagnostics.Process.Start(info)
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>What the mail sink printed so far: every message the site sent.</summary>
    Public Shared Function MailLog() As String
        Dim path = IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", ".run", "smtp.log")
        Using reader As New IO.StreamReader(New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Private Function Keep(response As HttpResponseMessage) As String
        LastUrl = If(response.RequestMessage.RequestUri.PathAndQuery, "/")
        LastPage = response.Content.ReadAsStringAsync().Result
        Status = response.StatusCode
        Location = If(response.Headers.Location Is Nothing, Nothing, response.Headers.Location.ToString())
        Return LastPage
    End Function

    Public Property Status As HttpStatusCode
    Public Property Location As String
End Class
