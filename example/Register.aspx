<%@ Page Language="C#" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Register</title><link rel="stylesheet" href="site.css" /></head>
<body>
<form id="form1" runat="server">
    <ALSATRO:RegisterModified ID="Register" runat="server" ForceLoginChange="true" ContinueDestinationPageUrl="~/Default.aspx" />
</form>
</body>
</html>
