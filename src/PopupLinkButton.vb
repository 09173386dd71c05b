' Makes a link button open URL in a new window on the client. The properties only store values in
' fields. When Load runs, the handler picks one of four window.open scripts from the two Boolean
' flags and attaches it as the onclick attribute, with PopupWidth and PopupHeight inserted as
' numbers.
Imports System
Imports System.Web.UI

<Assembly: TagPrefix("ALSATRO", "ALSATRO")> 

''' <summary>
''' A Linkbutton that pops up a new window of variable sizes
''' </summary>
''' <remarks></remarks>
Public Class PopupLinkButton

    Inherits System.Web.UI.WebControls.LinkButton

    Private _scrollbars As Boolean
    Private _resizable As Boolean
    ''' <summary>
    ''' An unset URL joins the script as an empty string, because VB's &amp; operator treats Nothing
    ''' as empty.
    ''' </summary>
    Private _URL As String
    Private _PopupHeight As Int32
    ''' <summary>
    ''' The width is inserted as a plain number and stays 0 until it is set.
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

    Private Sub PopupLinkButton_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' This parses as Resizable And (Scrollbars = True), so it is true only when both flags are
        ' set, producing features such as width=640,height=480,resizable,scrollbars.
        If Resizable And Scrollbars = True Then

            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",resizable,scrollbars')")


        ElseIf Resizable = False And Scrollbars = True Then

            ' Scrollbars alone leaves the resizable slot empty: width=640,height=480,,scrollbars.
            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",,scrollbars')")


        ElseIf Resizable = True And Scrollbars = False Then

            ' Resizable alone leaves the trailing slot empty: width=640,height=480,resizable, with
            ' nothing after the last comma.
            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",resizable,')")


        Else 'Resizable = False And Scrollbars = False

            Me.Attributes.Add("onclick", "javascript:window.open('" & URL & "', '', 'width=" & PopupWidth & ",height=" & PopupHeight & ",,')")


        End If

    End Sub


End Class
