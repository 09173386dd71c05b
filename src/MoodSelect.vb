Imports System.ComponentModel

Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Image map of six faces. A click stores the mood in the "Mood" cookie and reloads the page. On
''' render the current mood is shown in LabelResults, which must be set.
''' </summary>
Public Class MoodSelect
    Inherits System.Web.UI.WebControls.ImageMap

    Private _LabelResults As Label
    Public Overloads Property LabelResults() As Label
        Get
            Return _LabelResults
        End Get
        Set(ByVal value As Label)
            _LabelResults = value
        End Set
    End Property

    Private _ImageResponse As Boolean
    Public Overloads Property ImageResponse() As Boolean
        Get
            Return _ImageResponse
        End Get
        Set(ByVal value As Boolean)
            _ImageResponse = value
        End Set
    End Property

    Private _DefaultMessage As String
    Public Overloads Property DefaultMessage() As String
        Get
            Return _DefaultMessage
        End Get
        Set(ByVal value As String)
            _DefaultMessage = value
        End Set
    End Property

    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        MyBase.OnPreRender(e)
        'Display the current selected mood from the cookie
        Dim Cookie As HttpCookie = HttpContext.Current.Request.Cookies("Mood")

        ' With no cookie, DefaultMessage is shown.
        If Not (Cookie Is Nothing) Then
            If ImageResponse Then
                ' Matching is exact and case-sensitive. Any other cookie value leaves LabelResults
                ' unchanged in image mode.
                Select Case Cookie.Value
                    Case "Happy"
                        LabelResults.Text = "Current Mood: <img src='http://www.site.example/Images/Icons/happy.bmp' />"
                    Case "Sad"
                        LabelResults.Text = "Current Mood: <img src='http://www.site.example/Images/Icons/sad.bmp' />"
                    Case "OK"
                        LabelResults.Text = "Current Mood: <img src='http://www.site.example/Images/Icons/ok.bmp' />"
                    Case "Crying"
                        LabelResults.Text = "Current Mood: <img src='http://www.site.example/Images/Icons/cry.bmp' />"
                    Case "Confused"
                        LabelResults.Text = "Current Mood: <img src='http://www.site.example/Images/Icons/confused.bmp' />"
                    Case "Angry"
                        LabelResults.Text = "Current Mood: <img src='http://www.site.example/FCKeditor/editor/images/smiley/msn/angry_smile.gif' />"
                End Select
            Else
                ' The cookie comes from the client, so its value is HTML-encoded before display.
                LabelResults.Text = "Current Mood: " & HttpContext.Current.Server.HtmlEncode(Cookie.Value)
            End If
        Else
            LabelResults.Text = DefaultMessage
        End If
    End Sub

    Private Sub MoodSelect_Click(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ImageMapEventArgs) Handles Me.Click
        ' This text is shown only until the redirect below replaces the page.
        LabelResults.Text = "Your mood is: " & e.PostBackValue
        ' set a persistent cookie to save the user's Mood...
        HttpContext.Current.Response.Cookies("Mood").Value = e.PostBackValue.ToString()
        ' The cookie lasts 50 days from the click.
        HttpContext.Current.Response.Cookies("Mood").Expires = DateTime.Now.AddDays(50)

        ' Redirect back to the current page... this refreshes the website so it
        ' will read the PreRender code and set the current page's Mood from
        ' the Mood cookie before the page level code is executed
        HttpContext.Current.Response.Redirect(HttpContext.Current.Request.RawUrl)
    End Sub

    Private Sub MoodSelect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Image's url
        Me.ImageUrl = "http://www.site.example/Images/icons/mood_choose.bmp"
        HotSpotMode = HotSpotMode.PostBack

        'Add hot spots for each mood face
        Dim mood_happy As New RectangleHotSpot()
        Dim mood_sad As New RectangleHotSpot()
        Dim mood_ok As New RectangleHotSpot()
        Dim mood_cry As New RectangleHotSpot()
        Dim mood_confused As New RectangleHotSpot()
        Dim mood_angry As New RectangleHotSpot()

        ' Rectangle Hotspot for the "Happy" Face
        mood_happy.Left = "0"
        ' Coordinates are pixels on the mood image, and every face spans rows 0 to 31.
        mood_happy.Right = "35"
        mood_happy.Top = "0"
        mood_happy.Bottom = "31"
        ' Each PostBackValue must match a Case in OnPreRender for its icon to be shown.
        mood_happy.PostBackValue = "Happy"

        ' Rectangle Hotspot for the "Sad" Face
        mood_sad.Left = "35"
        mood_sad.Right = "73"
        mood_sad.Top = "0"
        mood_sad.Bottom = "31"
        mood_sad.PostBackValue = "Sad"

        ' Rectangle Hotspot for the "OK" Face
        mood_ok.Left = "73"
        mood_ok.Right = "109"
        mood_ok.Top = "0"
        mood_ok.Bottom = "31"
        mood_ok.PostBackValue = "OK"

        ' Rectangle Hotspot for the "CRY" Face
        mood_cry.Left = "109"
        mood_cry.Right = "140"
        mood_cry.Top = "0"
        mood_cry.Bottom = "31"
        mood_cry.PostBackValue = "Crying"

        ' Rectangle Hotspot for the "Confused" Face
        mood_confused.Left = "141"
        mood_confused.Right = "200"
        mood_confused.Top = "0"
        mood_confused.Bottom = "31"
        mood_confused.PostBackValue = "Confused"

        ' Rectangle Hotspot for the "Angry" Face
        mood_angry.Left = "200"
        mood_angry.Right = "241"
        mood_angry.Top = "0"
        mood_angry.Bottom = "31"
        mood_angry.PostBackValue = "Angry"

        ' Add the MoodYourSelf RectangleHotSpot
        HotSpots.Add(mood_happy)
        HotSpots.Add(mood_sad)
        HotSpots.Add(mood_ok)
        HotSpots.Add(mood_cry)
        HotSpots.Add(mood_confused)
        HotSpots.Add(mood_angry)
    End Sub

End Class
