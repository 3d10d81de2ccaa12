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
