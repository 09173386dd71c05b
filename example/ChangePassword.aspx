<%@ Page Language="C#" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Change your password</title><link rel="stylesheet" href="site.css" /></head>
<body>
<form id="form1" runat="server">
    <h2>Change your password</h2>
    <p><asp:LoginName ID="Name" runat="server" FormatString="{0}, your password must be changed before you go on." /></p>
    <p><a href="Default.aspx">Back to the controls</a></p>
</form>
</body>
</html>
