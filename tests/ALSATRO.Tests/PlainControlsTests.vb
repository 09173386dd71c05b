Imports System.Text
Imports Xunit

''' <summary>The controls of the example's main page that need no outside part.</summary>
Public Class PlainControlsTests

    <Fact>
    Public Sub MoodSelect_click_keeps_the_mood_in_its_cookie_and_the_label_shows_it()
        Dim b As New Browser()
        Assert.Contains(">No mood chosen yet<", b.Open("Default.aspx"))
        ' Posting the Mood control with argument "2" is expected to store "OK" in the Mood cookie
        ' and show it in the label.
        b.Post({"__EVENTTARGET", "Mood", "__EVENTARGUMENT", "2"})
        Assert.Equal("OK", b.Cookie("Mood"))
        Assert.Contains("<span id=""MoodLabel"">Current Mood: OK</span>", b.Html)
    End Sub

    <Fact>
    Public Sub PanelModified_close_hides_the_panel_on_that_page_for_the_session()
        Dim b As New Browser()
        Assert.Contains("<div id=""Notice"">", b.Open("Default.aspx"))
        ' Clicking the close button is posted as its name and caption.
        b.Post({"CloseButton", "Hide"})
        Assert.DoesNotContain("<div id=""Notice"">", b.Html)
        ' Reopening the page with the same Browser keeps the panel hidden, because the choice
        ' lasts for the session.
        Assert.DoesNotContain("<div id=""Notice"">", b.Open("Default.aspx"))
        b.Open("Login.aspx")
        ' Closing the panel on the login page is a separate step, and Default.aspx must stay
        ' hidden afterwards.
        b.Post({"CloseButton", "Hide"})
        Assert.DoesNotContain("<div id=""Notice"">", b.Html)
        Assert.DoesNotContain("<div id=""Notice"">", b.Open("Default.aspx"))
        ' A new Browser starts a new session, so the panel shows again.
        Assert.Contains("<div id=""Notice"">", New Browser().Open("Default.aspx"))
    End Sub

    <Fact>
    Public Sub PopupButton_opens_URL_resizable_with_scrollbars()
        ' The feature string lists resizable and scrollbars after the size. Parentheses are
        ' escaped because Matches takes a regex.
        Assert.Matches("name=""OpenButton""[^>]*onclick=""javascript:window.open\(&#39;Popup.html&#39;, &#39;&#39;, &#39;width=400,height=300,resizable,scrollbars&#39;\)", New Browser().Open("Default.aspx"))
    End Sub

    <Fact>
    Public Sub PopupLinkButton_opens_URL_with_scrollbars_only()
        ' The empty slot between the commas is where "resizable" sits when it is off.
        Assert.Matches("id=""OpenLinkButton"" onclick=""javascript:window.open\(&#39;Popup.html&#39;, &#39;&#39;, &#39;width=600,height=400,,scrollbars&#39;\)", New Browser().Open("Default.aspx"))
    End Sub

    <Fact>
    Public Sub Popuplink_shows_LinkText_opens_URL_resizable_and_stays_on_the_page()
        ' Here scrollbars is off, which leaves a trailing comma. The void(0) href keeps the page
        ' from navigating when the link is clicked.
        Assert.Contains("<a id=""OpenLink"" onclick=""javascript:window.open(&#39;Popup.html&#39;, &#39;&#39;, &#39;width=500,height=200,resizable,&#39;)"" href=""javascript:void(0)"">Popup link</a>", New Browser().Open("Default.aspx"))
    End Sub

    <Fact>
    Public Sub YahooEmail_links_open_in_its_iframe()
        Dim html = New Browser().Open("Default.aspx")
        ' All five links target the frame named ywindow, which the next assertion finds.
        Assert.Equal(5, RegularExpressions.Regex.Matches(html, "<a href='[^']*' target='ywindow'>").Count)
        Assert.Contains("<iframe src='http://www.personal-site.example/Yahoo/Icon.png' name='ywindow'", html)
    End Sub

    Private Shared Function Upload(button As String, name As String, type As String, size As Integer) As String
        Dim b As New Browser()
        b.Open("Default.aspx")
        ' Sends one file under the field "Upload" with the given name and content type. ASCII
        ' gives one byte per "a", so the file is exactly size bytes.
        Return b.Post({button, "x"}, "Upload", name, type, Encoding.ASCII.GetBytes(New String("a"c, size)))
    End Function

    <Fact>
    Public Sub UploadButton_saves_allowed_files_and_refuses_a_wrong_type_or_size()
        Dim folder = IO.Path.Combine(Browser.SiteFolder, "App_Data", "Uploads")
        ' The GUID prefix keeps this run's files apart from any others in the shared upload
        ' folder.
        Dim id = Guid.NewGuid().ToString("N")

        Assert.Contains("<span id=""UploadMessage"">Document saved.</span>", Upload("UploadDocument", id & "-doc.txt", "text/plain", 50))
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, id & "-doc.txt")))

        Assert.Contains("File type is text/plain, but only GIF or JPEG files are acceptable.", Upload("UploadImage", id & "-img.txt", "text/plain", 50))
        Assert.Contains("File type is image/png, but only Word, PDF, RTF, Text and Excel files are acceptable.", Upload("UploadDocument", id & "-doc.png", "image/png", 50))
        ' 2000 bytes is over the 1000-byte maximum.
        Assert.Contains("Maximum Size Exceeded.<br />File size is 2000 bytes, but the largest file allowed is 1000", Upload("UploadSized", id & "-big.bin", "application/octet-stream", 2000))
        ' 5 bytes is under the 10-byte minimum.
        Assert.Contains("Minimum Size Exceeded.<br />File size is 5 bytes, but the smallest file allowed is 10", Upload("UploadSized", id & "-tiny.bin", "application/octet-stream", 5))
        ' The file name's extension is checked even when the content type is allowed, as with
        ' image/gif here.
        Assert.Contains("File name is " & id & "-img.aspx, but only GIF or JPEG files are acceptable.", Upload("UploadImage", id & "-img.aspx", "image/gif", 50))
        Assert.Contains("File name is " & id & "-doc.aspx, but only Word, PDF, RTF, Text and Excel files are acceptable.", Upload("UploadDocument", id & "-doc.aspx", "text/plain", 50))
        ' Only the accepted "-doc.txt" file may exist for this prefix, which shows that every
        ' refused upload wrote nothing.
        Assert.Empty(IO.Directory.GetFiles(folder, id & "-*.*").Where(Function(f) Not f.EndsWith("-doc.txt")))

        ' UploadAny accepts a PNG that UploadDocument refused.
        Assert.Contains(">File saved.<", Upload("UploadAny", id & "-any.png", "image/png", 50))
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, id & "-any.png")))
    End Sub

    <Fact>
    Public Sub Tabs_carry_the_theme_class_of_their_Face_and_xp_when_none_is_set()
        Dim html = New Browser().Open("Default.aspx")
        ' The theme class comes from the tabs' Face setting.
        Assert.Contains("<div id=""ThemedTabs"" class=""ajax__tab_yuitabview-theme"">", html)
        ' Tabs with no Face fall back to the xp theme class.
        Assert.Contains("<div id=""PlainTabs"" class=""ajax__tab_xp-theme"">", html)
    End Sub

End Class
