' Stand-in for the skmControls2 library, which no registry here serves: a GridView that shows
' ArrowUpImageUrl (ascending) or ArrowDownImageUrl (descending) in the header of the sorted column.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace skmControls2

    Public Class GridView
        Inherits System.Web.UI.WebControls.GridView

        Public Property ArrowUpImageUrl As String
        Public Property ArrowDownImageUrl As String

        ' Added at render time, so URLs set as late as PreRender are the ones shown.
        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If SortExpression <> "" AndAlso HeaderRow IsNot Nothing Then
                For Each cell As TableCell In HeaderRow.Cells
                    Dim header = TryCast(cell, DataControlFieldHeaderCell)
                    If header IsNot Nothing AndAlso header.ContainingField.SortExpression = SortExpression Then
                        Dim arrow As New Image()
                        arrow.ImageUrl = If(SortDirection = WebControls.SortDirection.Ascending, ArrowUpImageUrl, ArrowDownImageUrl)
                        cell.Controls.Add(arrow)
                    End If
                Next
            End If
            MyBase.Render(writer)
        End Sub

    End Class

End Namespace
