' Turns a server button into a launcher for a popup window at URL. The property setters only fill
' fields. The Load handler reads those fields once per request and sets the onclick attribute to a
' window.open call. It picks one of four feature strings from the Resizable and Scrollbars flags,
' so the values must be in place before Load runs.
Imports System
Imports System.Web.UI

<Assembly: TagPrefix("ALSATRO", "ALSATRO")> 

''' <summary>
''' Button Link to Popup window
''' </summary>
''' <remarks></remarks>
Public Class PopupButton

    Inherits System.Web.UI.WebControls.Button

    Private _scrollbars As Boolean
    Private _resizable As Boolean
    Private _URL As String
    Private _PopupHeight As Int32
    ''' <summary>
    ''' The value goes into the width feature exactly as stored, so an Int32 left unset gives
    ''' width=0.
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

    Private Sub PopupButton_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' And binds more loosely than =, so this reads Resizable And (Scrollbars = True) and holds
        ' only when both flags are on. Example: URL help.aspx at 300 by 200 with both flags on
        ' gives window.open('help.aspx', '', 'width=300,height=200,resizable,scrollbars').
        If Resizable And Scrollbars = True Then

            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",resizable,scrollbars')")

         
        ElseIf Resizable = False And Scrollbars = True Then

            ' A flag that is off leaves an empty slot between commas instead of its name, for
            ' example 'width=300,height=200,,scrollbars'.
            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",,scrollbars')")


        ElseIf Resizable = True And Scrollbars = False Then

            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",resizable,')")


        Else 'Resizable = False And Scrollbars = False

            ' With both flags off, both slots are empty: 'width=300,height=200,,'.
            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",,')")


        End If

    End Sub


End Class
