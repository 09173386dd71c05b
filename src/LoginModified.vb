' Extends the login control so that a successful login can be sent to a change-password page
' instead of the normal destination, and a failed login writes a reason to the response.
' Application variables supply the registration and change-password URLs. ForceLoginChange
' redirects users whose membership Comment is "1", and ForceLoginExpire redirects when the
' password is at least LoginDuration days old. Either check sets the same destination.
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI.WebControls
Imports System.Drawing
Public Class LoginModified
    Inherits System.Web.UI.WebControls.Login

    Private _forceLoginChange As Boolean
    Public Overloads Property ForceLoginChange() As Boolean
        Get
            Return _forceLoginChange
        End Get
        Set(ByVal value As Boolean)
            _forceLoginChange = value
        End Set
    End Property

    Private _loginDuration As Integer
    Public Overloads Property LoginDuration() As Integer
        Get
            Return _loginDuration
        End Get
        Set(ByVal value As Integer)
            _loginDuration = value
        End Set
    End Property

    Private _forceLoginExpire As Boolean
    Public Overloads Property ForceLoginExpire() As Boolean
        Get
            Return _forceLoginExpire
        End Get
        Set(ByVal value As Boolean)
            _forceLoginExpire = value
        End Set
    End Property


    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        MyBase.OnPreRender(e)
        ' The value is read from Application state on every request, so a runtime change takes
        ' effect on the next request.
        CreateUserUrl = HttpContext.Current.Application("RegisterURL")
    End Sub

    Private Sub LoginModified_LoggedIn(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoggedIn
        ' Comment is trimmed, so " 1 " still counts as "1".
        Dim verified As String = Trim(Membership.GetUser(UserName).Comment)
        Dim lastpass As DateTime = Membership.GetUser(UserName).LastPasswordChangedDate
        If ForceLoginChange Then
            If verified = "1" Then
                DestinationPageUrl = HttpContext.Current.Application("ChgPwdURL")
            End If
        End If

        If ForceLoginExpire Then
            ' With LoginDuration 90, the redirect starts exactly 90 days after the last password
            ' change. LoginDuration defaults to 0, which redirects on every login while
            ' ForceLoginExpire is on.
            If Now >= lastpass.AddDays(LoginDuration) Then
                DestinationPageUrl = HttpContext.Current.Application("ChgPwdURL")
            End If
        End If

    End Sub

    Private Sub LoginModified_LoginError(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoginError

        ' The user is looked up again by name to explain the failure. A user who exists, is
        ' approved and is not locked out (a plain wrong password) gets no extra message. Approval
        ' is checked before lockout. The messages go straight into the response stream, ahead of
        ' the page's rendered markup.
        Dim u As MembershipUser = Membership.GetUser(Me.UserName)

        If u Is Nothing Then
            ' The typed user name is HTML-encoded before it is echoed back.
            HttpContext.Current.Response.Write("<h4 style='color:red;'>There is no user in the database with the username " & HttpContext.Current.Server.HtmlEncode(Me.UserName) & "</h4>")
        ElseIf Not u.IsApproved Then
            HttpContext.Current.Response.Write("<h4 style='color:red;'>Your account has not yet been approved by the site's administrators. Please try again later...</h4>")
        ElseIf u.IsLockedOut Then
            HttpContext.Current.Response.Write("<h4 style='color:red;'>Your account has been locked out because of a maximum number of incorrect login attempts. You will NOT be able to login until you contact a site administrator and have your account unlocked.</h4>")
        End If
    End Sub

End Class
