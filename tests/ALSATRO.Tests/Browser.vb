Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>Drives the running example site as a browser does: keeps cookies, follows redirects, posts forms back.</summary>
Public Class Browser
    ''' <summary>
    ''' Every request goes to this address, so the example site must already be listening on port
    ''' 8080 of the local machine.
    ''' </summary>
    Public Const Root As String = "http://127.0.0.1:8080/"

    Private ReadOnly cookies As New CookieContainer()
    ''' <summary>
    ''' The handler keeps one cookie container for all requests. A session or login cookie set by
    ''' one response is therefore sent with later ones, and Cookie can read it.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = cookies})
    Public Property Html As String
    Public Property Url As Uri

    Public Shared ReadOnly Property SiteFolder As String
        Get
            Dim dir = AppContext.BaseDirectory
            ' Walks up from the test binaries' folder until some ancestor holds an example folder.
            ' Trimming a trailing slash makes GetDirectoryName step to the parent instead of only
            ' dropping the slash.
            Do Until IO.Directory.Exists(IO.Path.Combine(dir, "example"))
                dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c))
            Loop
            Return IO.Path.Combine(dir, "example")
        End Get
    End Property

    Public Function Open(path As String) As String
        Return Keep(client.GetAsync(Root & path).Result)
    End Function

    ''' <summary>Posts the page's form with its hidden fields, the given name/value pairs and an optional file.</summary>
    Public Function Post(fields As String(), Optional fileField As String = Nothing, Optional fileName As String = Nothing,
                         Optional contentType As String = Nothing, Optional fileBytes As Byte() = Nothing) As String
        Dim values As New Dictionary(Of String, String)
        ' Hidden fields such as view state are carried over only when written in exactly this
        ' attribute order. Visible inputs are never collected, so their values must come through
        ' fields.
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            values(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' fields alternates names and values, for example {"Name", "x", "Go", "Go"}. A pair
        ' overrides any hidden field of the same name.
        For i = 0 To fields.Length - 1 Step 2
            values(fields(i)) = fields(i + 1)
        Next
        Dim form As New MultipartFormDataContent()
        For Each pair In values
            form.Add(New StringContent(pair.Value), pair.Key)
        Next
        If fileField IsNot Nothing Then
            Dim file As New ByteArrayContent(fileBytes)
            file.Headers.ContentType = New Headers.MediaTypeHeaderValue(contentType)
            form.Add(file, fileField, fileName)
        End If
        ' The action may be relative, so it is resolved against the current page's URL. HtmlDecode
        ' turns &amp; in its query back into &.
        Dim action = WebUtility.HtmlDecode(Regex.Match(Html, "<form [^>]*action=""([^""]*)""").Groups(1).Value)
        Return Keep(client.PostAsync(New Uri(Url, action), form).Result)
    End Function

    Public Function Cookie(name As String) As String
        Return cookies.GetCookies(New Uri(Root))(name)?.Value
    End Function

    Private Function Keep(response As HttpResponseMessage) As String
        ' HttpClient follows redirects by default, so this is the final page's address and Html is
        ' that page's markup.
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function
End Class
