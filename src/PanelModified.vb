' A panel that adds its own close button and stays hidden for the rest of the session once that
' button is clicked on a given page. On each Load it reads a session key built from the request's
' URL path and sets Visible from it. It then appends an opening div, the button and a closing tag
' to its children. ButtonClicked writes that key and redirects, so the next request loads the
' panel already hidden.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class PanelModified
    Inherits System.Web.UI.WebControls.Panel
    Private _closeText As String
    Public Overloads Property CloseText() As String
        Get
            Return _closeText
        End Get
        Set(ByVal value As String)
            _closeText = value
        End Set
    End Property

    Private _closeButtonAlign As CloseAlign
    Public Overloads Property CloseButtonAlign() As CloseAlign
        Get
            Return _closeButtonAlign
        End Get
        Set(ByVal value As CloseAlign)
            _closeButtonAlign = value
        End Set
    End Property
    ''' <summary>
    ''' The key comes from the Url server variable, which is the path without the query string.
    ''' Every panel of this type on the same page therefore shares one key, so closing one hides
    ''' them all, while panels on other pages stay shown.
    ''' </summary>
    Private Sub ButtonClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        'User  has seen pnl 
        HttpContext.Current.Session("PanelClose" + HttpContext.Current.Request.ServerVariables("Url")) = HttpContext.Current.Request.ServerVariables("Url") + "_On"
        'Redirect back to the same page
        HttpContext.Current.Response.Redirect(HttpContext.Current.Request.RawUrl)
    End Sub

    Private Sub PanelModified_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Hide the panel if it was closed on this page in the session
        If HttpContext.Current.Session("PanelClose" + HttpContext.Current.Request.ServerVariables("Url")) = HttpContext.Current.Request.ServerVariables("Url") + "_On" Then
            Me.Visible = False
        Else
            Me.Visible = True
        End If

        ' The button is recreated and its Click handler attached on every Load, including
        ' postbacks. This is what lets the framework raise Click for it.
        Dim b As New Button
        b.ID = "CloseButton"

        'Set text
        If CloseText IsNot Nothing Then
            ' Only Nothing falls back to "Close"; an empty string is kept as is.
            b.Text = CloseText
        Else
            b.Text = "Close"
        End If
        ' Left is the default.
        If CloseButtonAlign <> CloseAlign.Left Then
            Select Case CloseButtonAlign
                Case CloseAlign.Left
                    Me.Controls.Add(New LiteralControl("<div class='none' align='left'>"))

                Case CloseAlign.Center
                    Me.Controls.Add(New LiteralControl("<div class='none' align='center'>"))

                Case CloseAlign.Right
                    Me.Controls.Add(New LiteralControl("<div class='none' align='right'>"))

            End Select
        Else
            Me.Controls.Add(New LiteralControl("<div class='none' align='left'>"))
        End If
        'Add control
        Me.Controls.Add(b)
        'Add HTML Literal Control to the end of my button
        Me.Controls.Add(New LiteralControl("</div><br />"))
        AddHandler b.Click, AddressOf ButtonClicked
    End Sub
End Class
