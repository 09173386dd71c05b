' Builds a contact form inside this panel: a small link, a red confirmation label, and a hidden
' panel with name, email, comment-type and message inputs plus validators. A modal popup shows
' that panel when the link is clicked. The Load handler creates every child anew on each request
' and wires the Send button to Email_Click. Email_Click then finds those children by their fixed
' IDs, so the IDs set in Load and the ones looked up there must stay in step. On a valid submit it
' emails the entries to MailTo under EmailSubject and reports the outcome through SuccessMessage,
' ErrorMessage or the label.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AjaxControlToolkit
Imports System.Net.Mail

<Assembly: TagPrefix("ALSATRO", "ALSATRO")> 

''' <summary>
''' Link Button to contact us
''' </summary>
''' <remarks></remarks>
Public Class PopupContactUs
    Inherits System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' This is the subject line for the sent mail. Email_Click calls ToString on it, so it needs a
    ''' value before Send is clicked.
    ''' </summary>
    Private _EmailSubject As String
    Private _HeaderText As String
    ''' <summary>
    ''' This text is written raw into the response after a successful send, so any markup in it is
    ''' rendered as is.
    ''' </summary>
    Private _SuccessMessage As String
    Private _ErrorMessage As String
    Private _closeText As String
    ''' <summary>
    ''' This is the recipient passed as the MailMessage To argument, while the visitor's typed
    ''' address becomes the sender.
    ''' </summary>
    Private _mailTo As String
    ''' <summary>
    ''' This is the text of the link that opens the form; an empty or unset value falls back to
    ''' Email.
    ''' </summary>
    Private _popupText As String
#Region "Properties"
    Public Property EmailSubject() As String
        Get
            Return _EmailSubject
        End Get
        Set(ByVal Value As String)
            _EmailSubject = Value
        End Set
    End Property
    Public Property HeaderText() As String
        Get
            Return _HeaderText
        End Get
        Set(ByVal Value As String)
            _HeaderText = Value
        End Set
    End Property
    Public Property SuccessMessage() As String
        Get
            Return _SuccessMessage
        End Get
        Set(ByVal Value As String)
            _SuccessMessage = Value
        End Set
    End Property
    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal Value As String)
            _ErrorMessage = Value
        End Set
    End Property
    Public Property CloseText() As String
        Get
            Return _closeText
        End Get
        Set(ByVal Value As String)
            _closeText = Value
        End Set
    End Property
    Public Property MailTo() As String
        Get
            Return _mailTo
        End Get
        Set(ByVal Value As String)
            _mailTo = Value
        End Set
    End Property
    Public Property PopupText() As String
        Get
            Return _popupText
        End Get
        Set(ByVal Value As String)
            _popupText = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' This runs on every request, postbacks included, so the form's controls exist again with the
    ''' same IDs when the Send click is raised and when Email_Click looks them up. Creating them
    ''' only on first load would leave nothing to receive the posted values or the click.
    ''' </summary>
    Private Sub PopupEmail_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        'This sub will create a link button control named 'LinkPopupEmail'
        'The button is linked to the 'EmailPanel' Modal Pup Up
        'Inside the 'EmailPanel' are the following:
        '   TextBox control named 'txtFrom'
        '   TextBox control MultiLine named 'txtComments'
        '   Button control named 'btnSendEmail'
        '   Button named 'EmailCancel' used to close the panel

        'button control used to initiate the email form.
        'changed to linkbutton (p)
        
        Dim LinkPopupEmail As New LinkButton
        ' The modal popup extender at the end of this handler finds the link by this ID, so the
        ' two strings must match.
        LinkPopupEmail.ID = "LinkPopupEmail"
        ' An unset PopupText is Nothing, which VB string comparison treats as equal to an empty
        ' string, so both cases fall back to Email.
        If Not PopupText = "" Then LinkPopupEmail.Text = PopupText Else LinkPopupEmail.Text = "Email"
        LinkPopupEmail.Style.Add("font-size", "8pt")
        Controls.Add(LinkPopupEmail)

        Me.Controls.Add(New LiteralControl("<br>"))

        'label control added to display message.
        Dim lblConfirm As New Label
        ' Email_Click finds this label by its ID to show failure text.
        lblConfirm.ID = "lblConfirm"
        lblConfirm.Font.Bold = True
        lblConfirm.ForeColor = System.Drawing.Color.Red
        lblConfirm.Style.Add("font-size", "8pt")
        Me.Controls.Add(lblConfirm)

          
        'create panel control to house the email form controls
        Dim EmailPanel As New Panel
        EmailPanel.ID = "EmailPanel"
        ' The panel stays hidden until the modal popup extender shows it on the client; without
        ' display:none the form would appear inline on page load.
        EmailPanel.Style.Add("display", "none")
        EmailPanel.Style.Add("background-color", "#ffffdd")
        EmailPanel.Style.Add("border-width", "3px")
        EmailPanel.Style.Add("border-style", "solid")
        EmailPanel.Style.Add("border-color", "Gray")
        EmailPanel.Style.Add("padding", "3px")
        EmailPanel.Style.Add("width", "350px")
        ' The form is a two-column table made of raw literal markup placed between the real
        ' controls, and each LiteralControl renders in the order it is added.
        EmailPanel.Controls.Add(New LiteralControl("<table>"))
        EmailPanel.Controls.Add(New LiteralControl("<tr><td colspan='2'>"))
        Dim HeaderLabel As New Label
        ' An unset or empty HeaderText gives the heading Contact Us.
        If Not HeaderText = "" Then
            HeaderLabel.Text = "<h4>" & HeaderText & "</h4>"
        Else
            HeaderLabel.Text = "<h4>Contact Us</h4>"
        End If
        EmailPanel.Controls.Add(HeaderLabel)
        EmailPanel.Controls.Add(New LiteralControl("</td></tr>"))
        EmailPanel.Controls.Add(New LiteralControl("<tr><td colspan='2'>"))
        EmailPanel.Controls.Add(New LiteralControl("<h6 style='color: Red;'><i>Your Information</i></h6></td></tr>"))
        EmailPanel.Controls.Add(New LiteralControl("<tr><td>Name:&nbsp;</td>"))
        EmailPanel.Controls.Add(New LiteralControl("<td>"))

        Dim txtName As New TextBox
        txtName.ID = "txtName"

        Dim ReqVal2 As New RequiredFieldValidator
        ReqVal2.ID = "RequiredValidate2"
        ReqVal2.ControlToValidate = "txtName"
        ' Display None hides the validator's own inline text, and the callout extender below shows
        ' ErrorMessage in a bubble beside the field instead.
        ReqVal2.Display = ValidatorDisplay.None
        ReqVal2.ErrorMessage = "<b>Please enter your Name</b>"
        ' All validators and the Send button share the SendEmail group, so only that button
        ' triggers these checks.
        ReqVal2.ValidationGroup = "SendEmail"

        Dim MsgVal2 As New ValidatorCalloutExtender
        MsgVal2.ID = "ValidateCallout2"
        ' The callout points at the validator's ID, not the text box.
        MsgVal2.TargetControlID = "RequiredValidate2"
        MsgVal2.HighlightCssClass = "validatorCalloutHighlight"

        EmailPanel.Controls.Add(txtName)
        EmailPanel.Controls.Add(ReqVal2)
        EmailPanel.Controls.Add(MsgVal2)

        EmailPanel.Controls.Add(New LiteralControl("</td></tr>"))
        EmailPanel.Controls.Add(New LiteralControl("<tr><td>Email:&nbsp;</td>"))
        EmailPanel.Controls.Add(New LiteralControl("<td>"))

        'create a textbox to collect the email address
        Dim txtFrom As New TextBox
        txtFrom.ID = "txtFrom"

        'create a required field validator for the textbox
        Dim ReqVal1 As New RequiredFieldValidator
        ReqVal1.ID = "RequiredValidate1"
        ReqVal1.ControlToValidate = "txtFrom"
        ReqVal1.Display = ValidatorDisplay.None
        ReqVal1.ErrorMessage = "<b>Please enter an Email.</b>"
        ReqVal1.ValidationGroup = "SendEmail"

        'create a calloutextender control for the required field validator
        Dim MsgVal1 As New ValidatorCalloutExtender
        MsgVal1.ID = "ValidateCallout1"
        MsgVal1.TargetControlID = "RequiredValidate1"
        MsgVal1.HighlightCssClass = "validatorCalloutHighlight"

        ' <!--Needed to add regular expression validator to insure that emails are properly entered.-->
        Dim RegEmailValidator As New RegularExpressionValidator
        RegEmailValidator.ControlToValidate = "txtFrom"
        RegEmailValidator.ID = "RegularValidate1"
        RegEmailValidator.Display = ValidatorDisplay.None
        RegEmailValidator.ErrorMessage = "<b>Please enter a valid Email.</b>"
        ' The whole entry must match: word characters, an @, then word groups containing at least
        ' one dot, so a value with no dot after the @ is rejected. Empty input passes this check,
        ' which is why the required validator also guards txtFrom.
        RegEmailValidator.ValidationExpression = "\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*"
        RegEmailValidator.ValidationGroup = "SendEmail"

        Dim CalloutExtender As New ValidatorCalloutExtender
        CalloutExtender.ID = "RegularValidateCallout1"
        CalloutExtender.TargetControlID = "RegularValidate1"
        CalloutExtender.HighlightCssClass = "validatorCalloutHighlight"

        'add both controls and add to the email panel control
        EmailPanel.Controls.Add(ReqVal1)
        EmailPanel.Controls.Add(RegEmailValidator)
        EmailPanel.Controls.Add(MsgVal1)
        EmailPanel.Controls.Add(CalloutExtender)
        ' The validators and callouts come before txtFrom in the control tree, which works because
        ' they locate it by ID, not by position.
        EmailPanel.Controls.Add(txtFrom)

        EmailPanel.Controls.Add(New LiteralControl("</td></tr>"))

        EmailPanel.Controls.Add(New LiteralControl("<tr><td colspan='2'>"))
        EmailPanel.Controls.Add(New LiteralControl("<h6 style='color: Red;'><i>What you have to say</i></h6></td></tr>"))
        EmailPanel.Controls.Add(New LiteralControl("<tr><td colspan='2'>"))
        EmailPanel.Controls.Add(New LiteralControl("Type of Comment</td></tr>"))
        EmailPanel.Controls.Add(New LiteralControl("<tr><td colspan='2'>"))
        Dim Type As New RadioButtonList
        Type.ID = "rbl_Type"
        Type.Items.Add("Complaint")
        Type.Items.Add("Suggestion")
        Type.Items.Add("Praise")
        Type.RepeatDirection = RepeatDirection.Horizontal
        ' Suggestion is preselected, so a comment type is posted even when the visitor never
        ' touches the list, and SelectedItem in Email_Click has a value.
        Type.SelectedValue = "Suggestion"
        EmailPanel.Controls.Add(Type)


        'add label control to email panel control
        EmailPanel.Controls.Add(New LiteralControl("<tr><td>Message:&nbsp;</td>"))
        EmailPanel.Controls.Add(New LiteralControl("<td>"))

        'create a textbox to collect the comments
        Dim txtComments As New TextBox
        txtComments.ID = "txtComments"
        txtComments.TextMode = TextBoxMode.MultiLine
        ' Columns and Rows size the text area to 21 characters by 10 lines.
        txtComments.Columns = 21
        txtComments.Rows = 10

        'create a required field validator for the textbox
        Dim CommentsReqVal1 As New RequiredFieldValidator
        CommentsReqVal1.ID = "CommentsRequiredValidate1"
        CommentsReqVal1.ControlToValidate = "txtComments"
        CommentsReqVal1.Display = ValidatorDisplay.None
        CommentsReqVal1.ErrorMessage = "<b>Please enter your Comments.</b>"
        CommentsReqVal1.ValidationGroup = "SendEmail"

        'create a calloutextender control for the required field validator
        Dim CommentsMsgVal1 As New ValidatorCalloutExtender
        CommentsMsgVal1.ID = "CommentsValidateCallout1"
        CommentsMsgVal1.TargetControlID = "CommentsRequiredValidate1"
        CommentsMsgVal1.HighlightCssClass = "validatorCalloutHighlight"

        'add both controls and add to the email panel control
        EmailPanel.Controls.Add(txtComments)
        EmailPanel.Controls.Add(CommentsReqVal1)
        EmailPanel.Controls.Add(CommentsMsgVal1)

        EmailPanel.Controls.Add(New LiteralControl("</td></tr>"))

        'create button control to send the email
        EmailPanel.Controls.Add(New LiteralControl("<tr><td></td>"))
        EmailPanel.Controls.Add(New LiteralControl("<td>"))
        Dim btnSendEmail As New Button
        btnSendEmail.Text = "Send"
        btnSendEmail.ID = "btnSendEmail"
        ' Sharing the SendEmail group makes this button run the form's validators in the browser
        ' before posting, and Email_Click checks Page.IsValid again on the server.
        btnSendEmail.ValidationGroup = "SendEmail"
        ' The handler is attached on each request because the button itself is recreated each
        ' time.
        AddHandler btnSendEmail.Click, AddressOf Email_Click
        EmailPanel.Controls.Add(btnSendEmail)

        Dim EmailCancel As New Button
        ' The modal extender uses this ID as its cancel control to close the popup on the client;
        ' no server handler is attached to it.
        EmailCancel.ID = "EmailCancel"
        EmailCancel.Text = "Cancel"
        EmailPanel.Controls.Add(EmailCancel)

        EmailPanel.Controls.Add(New LiteralControl("</td></tr></table>"))

        'add email panel control to the main control
        Me.Controls.Add(EmailPanel)

        'create modalpopupextender control and link the button, the email panel control, and the cancel button
        Dim ModalPopupExtenderEmail As New ModalPopupExtender
        ModalPopupExtenderEmail.ID = "ModalPopupExtenderEmail"
        ' This ties the three pieces together by ID: clicking LinkPopupEmail shows EmailPanel over
        ' a modalBackground overlay, and EmailCancel hides it.
        ModalPopupExtenderEmail.TargetControlID = "LinkPopupEmail"
        ModalPopupExtenderEmail.PopupControlID = "EmailPanel"
        ModalPopupExtenderEmail.CancelControlID = "EmailCancel"
        ModalPopupExtenderEmail.BackgroundCssClass = "modalBackground"
        ModalPopupExtenderEmail.DropShadow = False
        Me.Controls.Add(ModalPopupExtenderEmail)


    End Sub
    Private Sub Email_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' FindControl returns Nothing when an ID no longer matches the one set in the Load
        ' handler, and DirectCast passes Nothing through, so the failure only appears where the
        ' variable is first used below.
        Dim txtFrom As System.Web.UI.WebControls.TextBox = DirectCast(Me.FindControl("txtFrom"), System.Web.UI.WebControls.TextBox)
        Dim txtName As System.Web.UI.WebControls.TextBox = DirectCast(Me.FindControl("txtName"), System.Web.UI.WebControls.TextBox)
        Dim rblType As System.Web.UI.WebControls.RadioButtonList = DirectCast(Me.FindControl("rbl_Type"), System.Web.UI.WebControls.RadioButtonList)
        Dim txtComments As System.Web.UI.WebControls.TextBox = DirectCast(Me.FindControl("txtComments"), System.Web.UI.WebControls.TextBox)
        Dim lblConfirm As System.Web.UI.WebControls.Label = DirectCast(Me.FindControl("lblConfirm"), System.Web.UI.WebControls.Label)
        ' ASP.NET has already run the SendEmail validators before raising the click, and this
        ' server-side result is what gates sending, since the client-side script may not have run.
        If Not Page.IsValid Then Exit Sub

        ' The visitor's typed address is the sender and MailTo is the recipient.
        Dim mail As New MailMessage(txtFrom.Text, MailTo.ToString())
        mail.Subject = EmailSubject.ToString()

        ' Each entry is HTML-encoded because the body is sent as HTML, so typing <b> arrives as
        ' &lt;b&gt; and shows as text. Example: choosing Praise with name N and message Hi yields
        ' <h5>New Praise From N</h5><h5>Hi</h5>.
        mail.Body = "<h5>New " & HttpUtility.HtmlEncode(rblType.SelectedItem.ToString()) & " From " & HttpUtility.HtmlEncode(txtName.Text) & "</h5><h5>" & HttpUtility.HtmlEncode(txtComments.Text) & "</h5>"
        mail.IsBodyHtml = True

        ' Created without arguments, the client takes its host and credentials from the
        ' application's mail configuration.
        Dim smtp As New SmtpClient()
        Try
            smtp.Send(mail)
            ' Response.Write puts SuccessMessage straight into the output stream ahead of the
            ' rendered page markup, not into lblConfirm.
            HttpContext.Current.Response.Write(SuccessMessage)
        Catch ex As SmtpException
            ' SMTP failures get fixed wording. Any other exception shows ErrorMessage, which
            ' leaves the label blank when it is unset.
            lblConfirm.Text = "There has been an SMTP Exception Error. Please Try again Later."
        Catch ex As Exception
            lblConfirm.Text = ErrorMessage
        End Try
        ' Both catch blocks end normally, so disposal runs after success and failure alike.
        mail.Dispose()
        smtp.Dispose()
    End Sub

End Class
