Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AjaxControlToolkit
Imports System.Net.Mail

<Assembly: TagPrefix("ALSATRO", "ALSATRO")> 

''' <summary>
''' Creates a popup for user to log on through the Login box or a form that can be dragged
''' </summary>
''' <remarks></remarks>
Public Class PopupLogin
    Inherits System.Web.UI.WebControls.Panel

    Private _closeText As String
    Private _loginText As String
    Private _welcomeMsg As String

#Region "Properties"

    ' FROM CONTROL Properties
    Public Property CloseText() As String
        Get
            Return _closeText
        End Get
        Set(ByVal Value As String)
            _closeText = Value
        End Set
    End Property

    Public Property LoginText() As String
        Get
            Return _loginText
        End Get
        Set(ByVal Value As String)
            _loginText = Value
        End Set
    End Property

    Public Property WelcomeMsg() As String
        Get
            Return _welcomeMsg
        End Get
        Set(ByVal Value As String)
            _welcomeMsg = Value
        End Set
    End Property


#End Region


#Region "Methods"
    ''' <summary>
    ''' Picks the branch from the current request's sign-in state. The controls are rebuilt on every
    ''' load so Login1 and btnCancel postbacks reach their handlers.
    ''' </summary>
    Private Sub PopupLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'This sub will create a login status link named 'LoginStatus1' for signed-in users,
        'or a login status link named 'LoginStatus2' linked to the 'Panel2' Modal Pop Up
        'that holds the Login control 'Login1' and the 'CancelButton' and 'btnCancel' links

        'Div to hold the login controls.
        Me.Controls.Add(New LiteralControl("<div>"))

        If HttpContext.Current.User.Identity.IsAuthenticated Then

            'Login Page Link Conditional
            Dim linkBtn As New LoginStatus
            linkBtn.ID = "LoginStatus1"
            linkBtn.Style.Add("font-size", "8pt")
            If Not LoginText = "" Then linkBtn.LoginText = LoginText Else linkBtn.LoginText = "Login"
            Me.Controls.Add(linkBtn)

            Me.Controls.Add(New LiteralControl("<br>"))

            'Just in case if people want a login Name
            Dim linkLabel As New LoginName
            ' LoginName replaces {0} in the format string with the signed-in user name, so a
            ' message such as "Welcome {0}" needs that placeholder to show the name.
            If Not WelcomeMsg = "" Then linkLabel.FormatString = WelcomeMsg
            Me.Controls.Add(linkLabel)

        Else

            'Login Page Link Conditional
            Dim linkBtn As New LoginStatus
            linkBtn.ID = "LoginStatus2"
            linkBtn.Style.Add("font-size", "8pt")
            If Not LoginText = "" Then linkBtn.LoginText = LoginText Else linkBtn.LoginText = "Login"
            Me.Controls.Add(linkBtn)

            Dim LoginPanel As New Panel
            LoginPanel.ID = "Panel2"
            LoginPanel.Style.Add("display", "none")
            Dim LoginCntl As New Login
            LoginCntl.ID = "Login1"
            ' Starts with the remember-me box ticked.
            LoginCntl.RememberMeSet = True
            LoginCntl.Style.Add("background-color", "#ffffdd")
            LoginCntl.Style.Add("border-width", "3px")
            LoginCntl.Style.Add("border-style", "solid")
            LoginCntl.Style.Add("border-color", "Gray")
            LoginCntl.Style.Add("padding", "3px")
            LoginCntl.Style.Add("width", "250px")

            Dim CancelButton As New LinkButton
            If Not CloseText = "" Then CancelButton.Text = CloseText Else CancelButton.Text = "Close"
            CancelButton.ID = "CancelButton"
            LoginPanel.Controls.Add(CancelButton)

            LoginPanel.Controls.Add(New LiteralControl("&nbsp;"))


            Dim CancelButton2 As New LinkButton
            CancelButton2.Text = "Cancel"
            CancelButton2.ID = "btnCancel"
            AddHandler CancelButton2.Click, AddressOf btnCancel_Click
            LoginPanel.Controls.Add(CancelButton2)

            LoginPanel.Controls.Add(LoginCntl)

            Me.Controls.Add(LoginPanel)

            Dim LoginModal As New ModalPopupExtender
            LoginModal.ID = "ModalPopupExtender1"
            ' The extender opens Panel2 when LoginStatus2 is clicked. These IDs must match those
            ' set above.
            LoginModal.TargetControlID = "LoginStatus2"
            LoginModal.PopupControlID = "Panel2"
            ' CancelButton only hides the popup on the client, while btnCancel posts back to
            ' btnCancel_Click.
            LoginModal.CancelControlID = "CancelButton"
            LoginModal.DropShadow = False
            LoginModal.BackgroundCssClass = "modalBackground"
            Me.Controls.Add(LoginModal)

        End If
        Me.Controls.Add(New LiteralControl("</div>"))

    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' RawUrl keeps the query string, while the reload drops all posted form state. Redirect
        ' ends the current response.
        HttpContext.Current.Response.Redirect(HttpContext.Current.Request.RawUrl)
    End Sub

#End Region
End Class
