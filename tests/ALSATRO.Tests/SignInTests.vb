Imports Xunit

''' <summary>LoginModified, RegisterModified and PopupLogin against the membership stand-in's seeded users.</summary>
Public Class SignInTests

    ''' <summary>
    ''' Reuses the caller's Browser, so cookies and the current URL carry over between sign-ins.
    ''' Opening Login.aspx first gives a fresh form.
    ''' </summary>
    Private Shared Function SignIn(b As Browser, name As String, password As String) As String
        b.Open("Login.aspx")
        Return b.Post({"SignIn$UserName", name, "SignIn$Password", password, "SignIn$LoginButton", "Log In"})
    End Function

    <Fact>
    Public Sub LoginModified_sends_forced_and_expired_users_to_ChgPwdURL_and_others_to_the_destination()
        Dim b As New Browser()
        SignIn(b, "alice", "Alice#2026")
        ' Url is the address after any redirect: the first seeded user reaches the default
        ' destination.
        Assert.Equal("/Default.aspx", b.Url.AbsolutePath)
        SignIn(b, "bob", "Bob#2026")
        ' The second and third users are both sent to the password-change page, one as a forced
        ' change and one as an expired password.
        Assert.Equal("/ChangePassword.aspx", b.Url.AbsolutePath)
        SignIn(b, "carol", "Carol#2026")
        Assert.Equal("/ChangePassword.aspx", b.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub LoginModified_explains_unknown_unapproved_and_locked_out_users_and_links_RegisterURL()
        Dim b As New Browser()
        ' The unknown name is echoed HTML-encoded at the very start of the response, followed by a
        ' link to the register page.
        Assert.StartsWith("<h4 style='color:red;'>There is no user in the database with the username nobody&lt;x&gt;</h4>", SignIn(b, "nobody<x>", "x"))
        Assert.Contains("<a href=""Register.aspx"">Register</a>", b.Html)
        Assert.StartsWith("<h4 style='color:red;'>Your account has not yet been approved", SignIn(b, "dave", "Dave#2026"))
        Assert.StartsWith("<h4 style='color:red;'>Your account has been locked out", SignIn(b, "erin", "Erin#2026"))
        ' A wrong password for an existing user gets no red explanation heading.
        Assert.DoesNotContain("<h4", SignIn(b, "alice", "wrong"))
    End Sub

    <Fact>
    Public Sub RegisterModified_marks_the_new_user_for_a_password_change()
        Dim b As New Browser()
        ' A random name keeps repeated runs from colliding in the user file.
        Dim name = "user" & Guid.NewGuid().ToString("N").Substring(0, 8)
        b.Open("Register.aspx")
        ' The ctl03 and container names are the generated names of the wizard's fields and its
        ' next button.
        b.Post({"Register$ctl03$UserName", name, "Register$ctl03$Password", "Secret#1", "Register$ctl03$ConfirmPassword", "Secret#1",
                "Register$ctl03$Email", name & "@alsatro.example", "Register$CustomNavigationTemplateContainerID0$StepNextButtonButton", "Create User"})
        ' The user file is tab-separated. Matching the name plus a tab avoids prefix matches, and
        ' Single fails on zero or duplicate lines.
        Dim line = IO.File.ReadAllLines(IO.Path.Combine(Browser.SiteFolder, "App_Data", "users.txt")).Single(Function(l) l.StartsWith(name & vbTab))
        ' The fourth column holds "1" when the user must change their password at next sign-in.
        Assert.Equal("1", line.Split(vbTab)(3))
        SignIn(b, name, "Secret#1")
        Assert.Equal("/ChangePassword.aspx", b.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub PopupLogin_signs_in_through_its_popup_and_then_welcomes_the_user()
        Dim b As New Browser()
        Dim html = b.Open("Default.aspx")
        Assert.Contains(">Login</a>", html)
        ' The popup panel is rendered hidden and is shown only by script.
        Assert.Contains("<div id=""Panel2"" style=""display:none;"">", html)
        ' The script finds the status link by its ID or, failing that, by its postback href.
        Assert.Contains("document.getElementById('LoginStatus2')||document.querySelector('[href*=""\'LoginStatus2$""]'),p=document.getElementById('Panel2'),c=document.getElementById('CancelButton')", html)
        ' Cancelling posts with a typed name, and the form must come back without that value.
        Assert.DoesNotContain("value=""zed""", b.Post({"Login1$UserName", "zed", "__EVENTTARGET", "btnCancel"}))
        Assert.Contains("name=""Login1$UserName""", b.Html)
        b.Post({"Login1$UserName", "alice", "Login1$Password", "Alice#2026", "Login1$LoginButton", "Log In"})
        Assert.Contains("Welcome back, alice!", b.Open("Default.aspx"))
        ' Once the user is signed in, the popup panel is no longer rendered at all.
        Assert.DoesNotContain("id=""Panel2""", b.Html)
    End Sub

End Class
