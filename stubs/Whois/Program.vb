' Stand-in for the outside whois web page that WhoIs downloads: an HTTP proxy that answers the
' whois URL from whois.txt beside it (domain, a tab, the record). Port: first argument, 8089 unset.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Loads tab-separated domain records, then serves loopback connections one at a time: it reads the
''' request line, skips the headers and answers the query parameter's record as HTML.
''' </summary>
Module Program

    Sub Main(args As String())
        Dim records As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each line In File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "whois.txt"))
            Dim parts = line.Split(ControlChars.Tab)
            If parts.Length = 2 Then records(parts(0)) = parts(1)
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 0, CInt(args(0)), 8089))
        listener.Start()
        Do
            Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim target = reader.ReadLine().Split(" "c)(1)
                Do While reader.ReadLine() <> ""
                Loop
                Dim query = WebUtility.UrlDecode(If(New Uri(target).Query.Split("query=").ElementAtOrDefault(1), "")).Trim()
                Dim record As String = Nothing
                Dim body = If(records.TryGetValue(query, record),
                    "<html><body><h1>Whois</h1><p class=""text12"">" & record & "</p></body></html>",
                    "<html><body><h1>Whois</h1><p>No match for " & WebUtility.HtmlEncode(query) & "</p></body></html>")
                Dim bytes = Encoding.UTF8.GetBytes(body)
                Dim head = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/html; charset=utf-8" & vbCrLf &
                    "Content-Length: " & bytes.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(bytes, 0, bytes.Length)
            End Using
        Loop
    End Sub

End Module
