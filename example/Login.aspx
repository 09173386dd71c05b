<%@ Page Language="C#" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Sign in</title><link rel="stylesheet" href="site.css" /></head>
<body>
<form id="form1" runat="server">
    <ALSATRO:PanelModified ID="Notice" runat="server" CloseText="Hide">This panel hides on this page for the session once closed.</ALSATRO:PanelModified>
    <ALSATRO:LoginModified ID="SignIn" runat="server" ForceLoginChange="true" ForceLoginExpire="true" LoginDuration="3650"
        CreateUserText="Register" CreateUserUrl="~/Register.aspx" DestinationPageUrl="~/Default.aspx" />
</form>
</body>
</html>
