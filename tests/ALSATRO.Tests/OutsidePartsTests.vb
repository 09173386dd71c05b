Imports Xunit

''' <summary>The controls that reach an outside part: the whois page (its stand-in) and the SMTP server.</summary>
Public Class OutsidePartsTests

    Private Shared Function Search(domain As String) As String
        Dim b As New Browser()
        b.Open("Default.aspx")
        ' Posts the domain box together with the query button's name and caption, which is how the
        ' server recognizes the button click.
        Return b.Post({"txtSearch", domain, "btnQuery", "Search Domain"})
    End Function

    <Fact>
    Public Sub WhoIs_shows_the_record_of_a_known_domain_and_a_message_for_an_unknown_one()
        Assert.Contains("<span id=""lblResults"">Registrant: Sample Domain Holder<br>", Search("sampledomain.example"))
        ' A domain with no record gets a fixed message in the same label.
        Assert.Contains("<span id=""lblResults"">Information about this domain is not available !!</span>", Search("unknown.example"))
    End Sub

    Private Shared ReadOnly Property MailFolder As String
        Get
            ' The folder sits next to the site folder, under .run/mail/new, where the SMTP
            ' server's messages are read as files.
            Return IO.Path.Combine(IO.Path.GetDirectoryName(Browser.SiteFolder), ".run", "mail", "new")
        End Get
    End Property

    Private Shared Function Send(name As String, email As String, comment As String) As String
        Dim b As New Browser()
        b.Open("Default.aspx")
        ' "Complaint" is the chosen radio value, which appears in the mail body's heading.
        Return b.Post({"txtName", name, "txtFrom", email, "rbl_Type", "Complaint", "txtComments", comment, "btnSendEmail", "Send"})
    End Function

    Private Shared Function MailsFrom(email As String) As String()
        ' No folder means no mail has arrived yet, so the result is empty, not an exception.
        If Not IO.Directory.Exists(MailFolder) Then Return {}
        ' Filters on the From header. Each test uses its own GUID address, so mail from other
        ' tests or runs cannot match.
        Return IO.Directory.GetFiles(MailFolder).Select(Function(f) IO.File.ReadAllText(f)).Where(Function(m) m.Contains("From: " & email)).ToArray()
    End Function

    <Fact>
    Public Sub PopupContactUs_Send_mails_MailTo_with_the_typed_name_type_and_encoded_comment()
        Dim email = Guid.NewGuid().ToString("N") & "@visitor.example"
        Assert.Contains("Thank you, your message was sent.", Send("Ann <b>", email, "Too <i>slow</i>"))
        Dim mail = Assert.Single(MailsFrom(email))
        Assert.Contains("To: webmaster@alsatro.example", mail)
        Assert.Contains("Subject: Contact from the ALSATRO example", mail)
        Assert.Contains("Content-Type: text/html", mail)
        ' Both the name and the comment arrive HTML-encoded in the body. TrimEnd drops the
        ' trailing line break before the end check.
        Assert.EndsWith(vbLf & "<h5>New Complaint From Ann &lt;b&gt;</h5><h5>Too &lt;i&gt;slow&lt;/i&gt;</h5>", mail.TrimEnd())
    End Sub

    <Fact>
    Public Sub PopupContactUs_shows_the_SMTP_error_and_sends_nothing_when_the_server_refuses_the_sender()
        ' The SMTP server refuses a MAIL FROM line longer than 512 bytes.
        Dim email = New String("a"c, 600) & Guid.NewGuid().ToString("N") & "@visitor.example"
        ' The address is over 600 characters, so the server refuses the sender before any message
        ' is stored.
        Dim html = Send("Ann", email, "Hello")
        Assert.Contains(">There has been an SMTP Exception Error. Please Try again Later.</span>", html)
        Assert.DoesNotContain("Thank you", html)
        ' The refusal must leave no message file for this address.
        Assert.Empty(MailsFrom(email))
    End Sub

End Class
