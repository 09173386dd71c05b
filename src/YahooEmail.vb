' Builds a mail toolbar and framed view inside a panel. On Load it appends literal HTML fragments
' whose tags open in one fragment and close in a later one, so they must stay in this order. Every
' link targets the frame named ywindow, so a click loads the mail page inside that frame rather
' than replacing the whole page.
Imports System.Web.UI

Public Class YahooEmail : Inherits System.Web.UI.WebControls.Panel

    Private Sub YahooEmail_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Dynamic literals are not kept between requests, so this runs on each Load, postbacks
        ' included.
        Me.Controls.Add(New LiteralControl("<div align='left' style='float:left; vertical-align:top; background-color:Transparent; width:300;'>"))
        Me.Controls.Add(New LiteralControl("<table border='0'>"))
        Me.Controls.Add(New LiteralControl("<tr><td>"))
        Me.Controls.Add(New LiteralControl("<h6><a href='http://us.m.yahoo.com/p/mail?fid=Inbox&amp;6=V#top' target='ywindow'>Inbox</a> |"))
        Me.Controls.Add(New LiteralControl("<a href='http://us.m.yahoo.com/p/mail/compose?fid=Inbox&amp;1=o' target='ywindow'>Compose</a> |"))
        Me.Controls.Add(New LiteralControl("<a href='http://us.m.yahoo.com/p/mail/folders?fid=Inbox&amp;9=w' target='ywindow'>Folder</a> |"))
        Me.Controls.Add(New LiteralControl("<a href='http://us.m.yahoo.com/p/addressbook?4=O' target='ywindow'>Contacts</a> |"))
        Me.Controls.Add(New LiteralControl("<a href='http://us.m.yahoo.com/p/logout?.done=http%3A%2F%2Fus.m.yahoo.com%2Fp%2Fmail' target='ywindow'>Sign Out</a>"))
        Me.Controls.Add(New LiteralControl("</h6></td></tr><tr><td><hr></td></tr><tr><td>"))
        ' Its name must match the links' target, or clicked pages open in a new window.
        Me.Controls.Add(New LiteralControl("<iframe src='http://www.personal-site.example/Yahoo/Icon.png' name='ywindow' width='300' height='348' frameborder='0' scrolling='AUTO'></iframe>"))
        Me.Controls.Add(New LiteralControl("</td></tr></table></div>"))
    End Sub

End Class
