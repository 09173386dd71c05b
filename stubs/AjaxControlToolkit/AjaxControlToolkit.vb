' Stand-in for the AjaxControlToolkit library, which no registry here serves: the members that
' ALSATRO calls, each rendering the small script that does its work in the browser.
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Enum SliderOrientation
    Horizontal
End Enum

''' <summary>Extends the control named by TargetControlID, looked up in the same naming container.</summary>
Public MustInherit Class ExtenderControlBase
    Inherits Control

    Public Property TargetControlID As String

    Protected Function Target() As Control
        Return NamingContainer.FindControl(TargetControlID)
    End Function

    Protected Function ClientIdOf(id As String) As String
        Dim found = NamingContainer.FindControl(id)
        Return If(found Is Nothing, "", found.ClientID)
    End Function

    ''' <summary>Writes script that runs once the page has loaded, so it finds elements rendered after it.</summary>
    Protected Sub WriteOnLoadScript(writer As HtmlTextWriter, script As String)
        writer.Write("<script type=""text/javascript"">window.addEventListener('load',function(){" & script & "});</script>")
    End Sub
End Class

''' <summary>A range input beside the text box; moving it writes the value and fires the box's change.</summary>
Public Class SliderExtender
    Inherits ExtenderControlBase

    Public Property Orientation As SliderOrientation

    Public Property Minimum As Double
        Get
            Return If(ViewState("Minimum"), 0.0)
        End Get
        Set(value As Double)
            ViewState("Minimum") = value
        End Set
    End Property

    Public Property Maximum As Double
        Get
            Return If(ViewState("Maximum"), 100.0)
        End Get
        Set(value As Double)
            ViewState("Maximum") = value
        End Set
    End Property

    Public Property Steps As Integer
        Get
            Return If(ViewState("Steps"), 0)
        End Get
        Set(value As Integer)
            ViewState("Steps") = value
        End Set
    End Property

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        Dim box = DirectCast(Target(), TextBox)
        Dim stepSize = If(Steps > 1, (Maximum - Minimum) / (Steps - 1), 1)
        writer.Write(String.Format("<input type=""range"" id=""{0}"" min=""{1}"" max=""{2}"" step=""{3}"" value=""{4}"" " &
            "onchange=""var t=document.getElementById('{5}');t.value=this.value;t.dispatchEvent(new Event('change'));"" />",
            ClientID, Minimum, Maximum, stepSize, HttpUtility.HtmlAttributeEncode(box.Text), box.ClientID))
    End Sub
End Class

''' <summary>Shows PopupControlID centred over a full-window background on a click of the target.</summary>
Public Class ModalPopupExtender
    Inherits ExtenderControlBase

    Public Property PopupControlID As String
    Public Property CancelControlID As String
    Public Property BackgroundCssClass As String
    Public Property DropShadow As Boolean

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        WriteOnLoadScript(writer, String.Format(
            "var t=document.getElementById('{0}')||document.querySelector('[href*=""\'{4}$""]'),p=document.getElementById('{1}'),c=document.getElementById('{2}'),b=document.createElement('div');" &
            "b.className='{3}';b.style.cssText='display:none;position:fixed;left:0;top:0;width:100%;height:100%;z-index:10000';document.body.appendChild(b);" &
            "p.style.position='fixed';p.style.left='50%';p.style.top='50%';p.style.transform='translate(-50%,-50%)';p.style.zIndex=10001;" &
            "function show(v,e){{e.preventDefault();b.style.display=p.style.display=v;}}" &
            "t.addEventListener('click',function(e){{show('block',e);}});if(c)c.addEventListener('click',function(e){{show('none',e);}});",
            Target().ClientID, ClientIdOf(PopupControlID), ClientIdOf(CancelControlID), BackgroundCssClass, Target().UniqueID))
    End Sub
End Class

''' <summary>While the target validator is invalid, shows its ErrorMessage beside the validated control.</summary>
Public Class ValidatorCalloutExtender
    Inherits ExtenderControlBase

    Public Property HighlightCssClass As String

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        Dim validator = DirectCast(Target(), BaseValidator)
        WriteOnLoadScript(writer, String.Format(
            "var v=document.getElementById('{0}'),c=document.getElementById('{1}'),d=document.createElement('div');" &
            "d.innerHTML='{2}';d.style.cssText='display:none;position:absolute;background:#ffffe0;border:1px solid red;padding:3px;z-index:10002;white-space:nowrap';" &
            "c.parentNode.insertBefore(d,c.nextSibling);" &
            "c.addEventListener('input',function(){{if(v&&v._isvalid===false)v._isvalid=v.evaluationfunction(v);}});" &
            "setInterval(function(){{var bad=v&&v._isvalid!==undefined?!v._isvalid:{3};d.style.display=bad?'inline-block':'none';" &
            "if(bad!==d.on){{d.on=bad;c.classList.toggle('{4}',bad);}}}},200);",
            validator.ClientID, ClientIdOf(validator.ControlToValidate), HttpUtility.JavaScriptStringEncode(validator.ErrorMessage),
            If(validator.IsValid, "false", "true"), HighlightCssClass))
    End Sub
End Class

''' <summary>One tab of a TabContainer: its header text and the template of its content.</summary>
<ParseChildren(True), PersistChildren(False)>
Public Class TabPanel
    Inherits WebControl

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Public Property HeaderText As String

    <TemplateInstance(TemplateInstance.Single)>
    Public Property ContentTemplate As ITemplate

    Protected Overrides Sub OnInit(e As EventArgs)
        If ContentTemplate IsNot Nothing Then ContentTemplate.InstantiateIn(Me)
        MyBase.OnInit(e)
    End Sub
End Class

''' <summary>A row of tab headers over its TabPanels, one shown at a time; a click switches with no postback.</summary>
<ParseChildren(False), PersistChildren(True)>
Public Class TabContainer
    Inherits WebControl

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        Dim panels = Controls.OfType(Of TabPanel)().ToList()
        writer.Write("<div class=""ajax__tab_header"">")
        For i = 0 To panels.Count - 1
            writer.Write(String.Format("<span class=""ajax__tab_tab"" onclick=""var b=document.getElementById('{0}_body').children;" &
                "for(var j=0;j<b.length;j++)b[j].style.display=j=={1}?'':'none';"">{2}</span> ", ClientID, i, HttpUtility.HtmlEncode(panels(i).HeaderText)))
        Next
        writer.Write("</div><div id=""" & ClientID & "_body"" class=""ajax__tab_body"">")
        For i = 0 To panels.Count - 1
            If i > 0 Then panels(i).Style("display") = "none"
            panels(i).RenderControl(writer)
        Next
        writer.Write("</div>")
    End Sub
End Class
