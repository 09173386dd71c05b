<%@ Page Language="C#" AutoEventWireup="false" Inherits="Example._Default" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>ALSATRO controls</title>
    <link rel="stylesheet" href="site.css" />
</head>
<body>
<form id="form1" runat="server">
    <ALSATRO:PopupLogin ID="SignInPopup" runat="server" LoginText="Login" CloseText="Close" WelcomeMsg="Welcome back, {0}!" />

    <h2>MoodSelect</h2>
    <ALSATRO:MoodSelect ID="Mood" runat="server" DefaultMessage="No mood chosen yet" />
    <asp:Label ID="MoodLabel" runat="server" />

    <h2>PanelModified</h2>
    <ALSATRO:PanelModified ID="Notice" runat="server" CloseText="Hide" CloseButtonAlign="Right">This panel hides for the session once closed.</ALSATRO:PanelModified>

    <h2>Popups</h2>
    <ALSATRO:PopupButton ID="OpenButton" runat="server" Text="Popup button" URL="Popup.html" PopupWidth="400" PopupHeight="300" Resizable="true" Scrollbars="true" />
    <ALSATRO:PopupLinkButton ID="OpenLinkButton" runat="server" Text="Popup link button" URL="Popup.html" PopupWidth="600" PopupHeight="400" Scrollbars="true" />
    <ALSATRO:Popuplink ID="OpenLink" runat="server" LinkText="Popup link" URL="Popup.html" PopupWidth="500" PopupHeight="200" Resizable="true" />

    <h2>YahooEmail</h2>
    <ALSATRO:YahooEmail ID="Mail" runat="server" />
    <div style="clear:both"></div>

    <h2>UploadButton</h2>
    <asp:FileUpload ID="Upload" runat="server" />
    <ALSATRO:UploadButton ID="UploadAny" runat="server" Text="Upload any file" UploadType="None" SuccessMessage="File saved." />
    <ALSATRO:UploadButton ID="UploadImage" runat="server" Text="Upload an image" UploadType="Image" SuccessMessage="Image saved." />
    <ALSATRO:UploadButton ID="UploadDocument" runat="server" Text="Upload a document" UploadType="Document" SuccessMessage="Document saved." />
    <ALSATRO:UploadButton ID="UploadSized" runat="server" Text="Upload 10 to 1000 bytes" MinSize="10" MaxSize="1000" SuccessMessage="Small file saved." />
    <br /><asp:Label ID="UploadMessage" runat="server" />

    <h2>WhoIs</h2>
    <ALSATRO:WhoIs ID="Whois" runat="server" />

    <h2>PopupContactUs</h2>
    <ALSATRO:PopupContactUs ID="Contact" runat="server" MailTo="webmaster@alsatro.example" EmailSubject="Contact from the ALSATRO example"
        HeaderText="Write to us" SuccessMessage="Thank you, your message was sent." ErrorMessage="Your message could not be sent." />

    <h2>Tabs</h2>
    <ALSATRO:Tabs ID="ThemedTabs" runat="server" Face="YUI">
        <ajaxToolkit:TabPanel ID="FirstTab" runat="server" HeaderText="First"><ContentTemplate>Content of the first tab.</ContentTemplate></ajaxToolkit:TabPanel>
        <ajaxToolkit:TabPanel ID="SecondTab" runat="server" HeaderText="Second"><ContentTemplate>Content of the second tab.</ContentTemplate></ajaxToolkit:TabPanel>
    </ALSATRO:Tabs>
    <ALSATRO:Tabs ID="PlainTabs" runat="server">
        <ajaxToolkit:TabPanel ID="OnlyTab" runat="server" HeaderText="Default face"><ContentTemplate>A container with no Face set.</ContentTemplate></ajaxToolkit:TabPanel>
    </ALSATRO:Tabs>
</form>
</body>
</html>
