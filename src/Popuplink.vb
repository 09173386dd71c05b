' Renders a hyperlink that opens URL in a sized popup window instead of navigating. Its properties
' only store values. The Load handler copies LinkText into the link text, points NavigateUrl at a
' do-nothing script, and adds an onclick window.open call whose feature string depends on the
' Resizable and Scrollbars flags.
Imports System
Imports System.Web.UI

<Assembly: TagPrefix("ALSATRO", "ALSATRO")> 

''' <summary>
''' HyperLink control to create a popup
''' </summary>
''' <remarks></remarks>
Public Class Popuplink
    Inherits System.Web.UI.WebControls.HyperLink

    Private _scrollbars As Boolean
    Private _resizable As Boolean
    Private _URL As String
    Private _linkText As String
    Private _PopupHeight As Int32
    ''' <summary>
    ''' This is the pixel width for the popup and stays 0 until it is set.
    ''' </summary>
    Private _PopupWidth As Int32

#Region "Properies"
    Public Property Scrollbars() As Boolean
        Get
            Return _scrollbars

        End Get

        Set(ByVal Value As Boolean)

            _scrollbars = Value
        End Set
    End Property

    Public Property Resizable() As Boolean
        Get
            Return _resizable
        End Get

        Set(ByVal Value As Boolean)
            _resizable = Value
        End Set
    End Property


    Public Property URL() As String
        Get
            Return _URL
        End Get

        Set(ByVal Value As String)
            _URL = Value
        End Set
    End Property

    Public Property LinkText() As String
        Get
            Return _linkText
        End Get

        Set(ByVal Value As String)
            _linkText = Value
        End Set
    End Property
    Public Property PopupHeight() As Int32
        Get
            Return _PopupHeight
        End Get

        Set(ByVal Value As Int32)
            _PopupHeight = Value
        End Set
    End Property

    Public Property PopupWidth() As Int32
        Get
            Return _PopupWidth
        End Get

        Set(ByVal Value As Int32)
            _PopupWidth = Value
        End Set
    End Property
#End Region

    Private Sub Popuplink_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
        ' This overwrites any Text set directly on the control on each request, and an unset
        ' LinkText yields empty link text.
        Text = LinkText
        ' void(0) makes the href itself do nothing, so only the onclick script opens a window and
        ' the current page stays where it is.
        NavigateUrl = "javascript:void(0)"

        ' Because = binds tighter than And, this branch needs both flags true, and the remaining
        ' branches cover the other three combinations.
        If Resizable And Scrollbars = True Then

            ' A width of 500 and a height of 400 with both flags on give
            ' 'width=500,height=400,resizable,scrollbars'.
            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",resizable,scrollbars')")

        ElseIf Resizable = False And Scrollbars = True Then

            ' A flag that is off leaves an empty entry, for example
            ' 'width=500,height=400,,scrollbars'.
            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",,scrollbars')")


        ElseIf Resizable = True And Scrollbars = False Then

            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",resizable,')")


        Else 'Resizable = False And Scrollbars = False

            ' With neither flag set, the string is 'width=500,height=400,,' with both slots empty,
            ' and unset sizes appear as 0.
            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",,')")


        End If
    End Sub
End Class
