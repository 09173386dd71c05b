Imports System.Web.UI.WebControls

Public Class Data
    Inherits System.Web.UI.Page

    Protected SearchText As TextBox
    Protected SearchButton As ALSATRO.GridSearchBox
    Protected SearchResults As GridView

    ''' <summary>
    ''' Wired at Init so the search button has its criteria box and target grid before load and
    ''' postback events run.
    ''' </summary>
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        SearchButton.SourceCriteria = SearchText
        SearchButton.GridName = SearchResults
    End Sub

End Class
