' Extends a grid view with a custom bottom pager, an optional delete confirmation, optional hover
' highlighting of data rows and fixed sort-arrow images. InitializePager builds the pager cell
' with a page list, first/previous/next/last image buttons, a current-page label, a page-size list
' and a record count. Grid_DataBound then fills the page list and the label and selects the
' current page size, finding each control by its ID in the bottom pager row. The two list handlers
' change PageIndex or PageSize on postback. The highlight settings live in ViewState, while
' ConfirmDeleteText is held only in a field.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Public Class Grid
    Inherits skmControls2.GridView

    ''' <summary>
    ''' Gets or sets confirmation dialog text to display
    ''' before deleting a row from the grid.
    ''' </summary>
    ''' 
    Private _ConfirmDeleteText As String
    ''' <summary>
    ''' Because it is a plain field rather than ViewState, the value lasts only for the current
    ''' request. A null or empty value turns the confirmation off (see OnRowDataBound).
    ''' </summary>
    Public Overloads Property ConfirmDeleteText() As String
        Get
            Return _ConfirmDeleteText
        End Get
        Set(ByVal value As String)
            _ConfirmDeleteText = value
        End Set
    End Property
    ''' <summary>
    ''' These defaults are applied when the control is constructed, so attributes set in page
    ''' markup, which are applied afterwards, can still override them.
    ''' </summary>
    Public Sub New()
        Me.PagerSettings.Position = PagerPosition.Bottom
        Me.AllowSorting = True
        Me.AllowPaging = True
    End Sub
    ''' <summary>
    ''' Runs for every bound row, including header and footer rows. Rows with no matching link get
    ''' Nothing from FindDeleteButton and are left unchanged. The base call comes last, so
    ''' RowDataBound handlers already see the confirmation attached.
    ''' </summary>
    Protected Overrides Sub OnRowDataBound(ByVal e As GridViewRowEventArgs)
        If Not String.IsNullOrEmpty(ConfirmDeleteText) Then
            Dim deleteButton As LinkButton = FindDeleteButton(e.Row)

            If deleteButton IsNot Nothing Then
                ' The text is escaped into a single-quoted script string, and returning false
                ' from confirm cancels the postback.
                deleteButton.OnClientClick = String.Format("return confirm('{0}');", HttpUtility.JavaScriptStringEncode(ConfirmDeleteText))
            End If

        End If
        MyBase.OnRowDataBound(e)
    End Sub

    ''' <summary>
    ''' Looks only in the first cell and only at its direct child controls. It returns the first
    ''' LinkButton whose CommandName equals "Delete", or Nothing. Being Overridable, it lets a
    ''' derived grid look somewhere else.
    ''' </summary>
    Protected Overridable Function FindDeleteButton(ByVal row As GridViewRow) As LinkButton
        Dim deleteLink As LinkButton = Nothing
        Dim cell As TableCell = row.Cells(0)
        deleteLink = (From link In cell.Controls.OfType(Of LinkButton)() Where link.CommandName = "Delete" Select link).FirstOrDefault()
        Return deleteLink
    End Function

    ''' <summary>
    ''' Replaces the base pager entirely with one cell spanning every column. The fixed control IDs
    ''' matter: Grid_DataBound and PageDropDownList_SelectedIndexChanged find the controls by these
    ''' IDs, so renaming one here breaks those lookups. The First/Prev/Next/Last buttons use
    ''' CommandName "Page" with the standard arguments, so the GridView's own paging command
    ''' handling moves the page without extra code.
    ''' </summary>
    Protected Overrides Sub InitializePager(ByVal row As System.Web.UI.WebControls.GridViewRow, ByVal columnSpan As Integer, ByVal pagedDataSource As System.Web.UI.WebControls.PagedDataSource)
        Dim myTableCell As New TableCell()
        Dim myLabel1 As New Label()
        myLabel1.Text = "Select a page: &nbsp;&nbsp;"
        myTableCell.Controls.Add(myLabel1)
        Dim myPageDropDownList As New DropDownList()
        ' Left empty here. Grid_DataBound adds one item per page after binding.
        myPageDropDownList.ID = "PageDropDownList"
        myPageDropDownList.AutoPostBack = True
        AddHandler myPageDropDownList.SelectedIndexChanged, AddressOf PageDropDownList_SelectedIndexChanged
        myTableCell.Controls.Add(myPageDropDownList)

        Dim myLabelSpacer1 As New Label
        myLabelSpacer1.Text = "&nbsp;&nbsp;"
        myTableCell.Controls.Add(myLabelSpacer1)

        Dim myImageButtonFirst As New ImageButton
        myImageButtonFirst.ID = "ImageButtonFirst"
        myImageButtonFirst.CommandName = "Page"
        myImageButtonFirst.CommandArgument = "First"
        myImageButtonFirst.ImageUrl = "http://www.site.example/DynamicData/Content/Images/PgFirst.gif"
        myTableCell.Controls.Add(myImageButtonFirst)

        Dim myLabelSpacer2 As New Label
        myLabelSpacer2.Text = "&nbsp;&nbsp;"
        myTableCell.Controls.Add(myLabelSpacer2)

        Dim myImageButtonPrevious As New ImageButton
        myImageButtonPrevious.ID = "ImageButtonPrevious"
        myImageButtonPrevious.CommandName = "Page"
        myImageButtonPrevious.CommandArgument = "Prev"
        myImageButtonPrevious.ImageUrl = "http://www.site.example/DynamicData/Content/Images/PgPrev.gif"
        myTableCell.Controls.Add(myImageButtonPrevious)

        Dim myLabelSpacer3 As New Label
        myLabelSpacer3.Text = "&nbsp;&nbsp;"
        myTableCell.Controls.Add(myLabelSpacer3)

        ' Its text is set in Grid_DataBound once PageIndex and PageCount are known.
        Dim myCurrentPageLabel As New Label
        myCurrentPageLabel.ID = "CurrentPageLabel"
        myTableCell.Controls.Add(myCurrentPageLabel)

        Dim myLabelSpacer4 As New Label
        myLabelSpacer4.Text = "&nbsp;&nbsp;"
        myTableCell.Controls.Add(myLabelSpacer4)

        Dim myImageButtonNext As New ImageButton
        myImageButtonNext.ID = "ImageButtonNext"
        myImageButtonNext.CommandName = "Page"
        myImageButtonNext.CommandArgument = "Next"
        myImageButtonNext.ImageUrl = "http://www.site.example/DynamicData/Content/Images/PgNext.gif"
        myTableCell.Controls.Add(myImageButtonNext)

        Dim myLabelSpacer5 As New Label
        myLabelSpacer5.Text = "&nbsp;&nbsp;"
        myTableCell.Controls.Add(myLabelSpacer5)

        Dim myImageButtonLast As New ImageButton
        myImageButtonLast.ID = "ImageButtonLast"
        myImageButtonLast.CommandName = "Page"
        myImageButtonLast.CommandArgument = "Last"
        myImageButtonLast.ImageUrl = "http://www.site.example/DynamicData/Content/Images/PgLast.gif"
        myTableCell.Controls.Add(myImageButtonLast)

        Dim myLabelSpacer6 As New Label
        myLabelSpacer6.Text = "&nbsp;&nbsp;"
        myTableCell.Controls.Add(myLabelSpacer6)

        Dim myResultsPerPageLabel As New Label
        myResultsPerPageLabel.Text = "Results per page: &nbsp;&nbsp;"
        myTableCell.Controls.Add(myResultsPerPageLabel)


        Dim myDropDownListPageSize As New DropDownList
        myDropDownListPageSize.ID = "DropDownListPageSize"
        myDropDownListPageSize.AutoPostBack = True
        ' Grid_DataBound selects the entry whose value matches PageSize, adding it when it is none of these.
        myDropDownListPageSize.Items.Add("5")
        myDropDownListPageSize.Items.Add("10")
        myDropDownListPageSize.Items.Add("15")
        myDropDownListPageSize.Items.Add("20")
        AddHandler myDropDownListPageSize.SelectedIndexChanged, AddressOf DropDownListPageSize_SelectedIndexChanged
        myTableCell.Controls.Add(myDropDownListPageSize)

        Dim myLabelSpacer8 As New Label
        myLabelSpacer8.Text = "&nbsp;"
        myTableCell.Controls.Add(myLabelSpacer8)

        Dim myRecordsFoundLabel As New Label()
        ' DataSourceCount is the total across all pages, not just the rows shown. For example, 23
        ' records at page size 10 show "23 record(s) found" on each of the three pages.
        myRecordsFoundLabel.Text = pagedDataSource.DataSourceCount.ToString() & "&nbsp;record(s)&nbsp;found<br />"
        myTableCell.Controls.Add(myRecordsFoundLabel)
        myTableCell.ColumnSpan = columnSpan
        row.Cells.Add(myTableCell)
    End Sub

    ''' <summary>
    ''' Runs after each bind. When PageCount is 0 there is nothing to page, so the whole block is
    ''' skipped.
    ''' </summary>
    Private Sub Grid_DataBound(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DataBound
        If Me.PageCount > 0 Then

            Dim bottomPagerRow As GridViewRow = Me.BottomPagerRow

            Dim pageDropDownList As DropDownList = DirectCast(bottomPagerRow.Cells(0).FindControl("PageDropDownList"), DropDownList)

            Dim myDropDownListPageSize As DropDownList = DirectCast(bottomPagerRow.Cells(0).FindControl("DropDownListPageSize"), DropDownList)

            Dim currentPageLabel As Label = DirectCast(bottomPagerRow.Cells(0).FindControl("CurrentPageLabel"), Label)

            If pageDropDownList IsNot Nothing Then
                ' Items are only appended, because the list InitializePager creates starts empty.
                ' Item i shows i+1, so page index 2 reads "3".
                ' PageDropDownList_SelectedIndexChanged relies on each item's position equalling
                ' its page index.
                For i As Integer = 0 To Me.PageCount - 1
                    Dim pageNumber As Integer = i + 1
                    Dim pageItem As New ListItem(pageNumber.ToString())
                    If i = Me.PageIndex Then
                        pageItem.Selected = True
                    End If
                    pageDropDownList.Items.Add(pageItem)
                Next
            End If

            If currentPageLabel IsNot Nothing Then
                ' PageIndex is zero-based, so index 0 with 4 pages reads "Page 1 of 4".
                Dim pg As Integer = Me.PageIndex + 1
                currentPageLabel.Text = "Page " & pg.ToString() & " of " & Me.PageCount.ToString()
            End If

            ' A PageSize outside 5/10/15/20, say 25, is appended first. That way the SelectedValue
            ' assignment below has a matching item to select.
            If myDropDownListPageSize.Items.FindByValue(Me.PageSize.ToString()) Is Nothing Then myDropDownListPageSize.Items.Add(Me.PageSize.ToString())
            myDropDownListPageSize.SelectedValue = Me.PageSize.ToString()


        End If
    End Sub
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        MyBase.OnPreRender(e)
        'Custom sorting icons
        ArrowUpImageUrl = "http://www.site.example/DynamicData/Content/Images/SortUp.gif"
        ArrowDownImageUrl = "http://www.site.example/DynamicData/Content/Images/SortDown.gif"
    End Sub

    ''' <summary>
    ''' Since each item sits at its own zero-based page index, SelectedIndex becomes PageIndex
    ''' directly: picking "3" sets PageIndex 2. No explicit rebind is done here.
    ''' </summary>
    Protected Sub PageDropDownList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim bottomPagerRow As GridViewRow = Me.BottomPagerRow
        Dim pageList As DropDownList = DirectCast(bottomPagerRow.Cells(0).FindControl("PageDropDownList"), DropDownList)
        Me.PageIndex = pageList.SelectedIndex
    End Sub

    ''' <summary>
    ''' The new size is read from the sender's selected value. Binding at the new size can pull
    ''' PageIndex back when the old index lies past the last page. For example, with 30 records,
    ''' index 5 at size 5 can only be index 1 at size 20. The second DataBind then renders with the
    ''' corrected index.
    ''' </summary>
    Protected Sub DropDownListPageSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim pageSizeList As DropDownList = DirectCast(sender, DropDownList)
        Me.PageSize = Convert.ToInt32(pageSizeList.SelectedValue)
        Dim currentPageIndex As Integer = Me.PageIndex
        'bind the gridview
        DataBind()
        If Me.PageIndex <> currentPageIndex Then
            'DataBind a 2nd time if the PageIndex changes...
            DataBind()
        End If
    End Sub

    ''' <summary>use the RowHighlightColor property to specify highlight color and use the MouseHoverRowHighlightEnabled property to turn on highlighting)</summary>

    Public Property MouseHoverRowHighlightEnabled() As Boolean
        Get
            ' With nothing stored in ViewState, highlighting is off.
            If ViewState("MouseHoverRowHighlightEnabled") IsNot Nothing Then
                Return CBool(ViewState("MouseHoverRowHighlightEnabled"))
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ViewState("MouseHoverRowHighlightEnabled") = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to yellow when never set. Stored in ViewState, so a value set once persists across
    ''' postbacks.
    ''' </summary>
    Public Property RowHighlightColor() As System.Drawing.Color
        Get
            If ViewState("RowHighlightColor") IsNot Nothing Then
                Return CType(ViewState("RowHighlightColor"), Drawing.Color)

            Else
                Return System.Drawing.Color.Yellow

            End If
        End Get
        Set(ByVal value As System.Drawing.Color)
            ViewState("RowHighlightColor") = value
        End Set
    End Property

    ''' <summary>
    ''' Hooked on RowCreated rather than RowDataBound, so rows rebuilt from ViewState on a postback
    ''' without a rebind also get the attributes. onmouseover saves the row's inline background in
    ''' an originalstyle property that onmouseout restores. ColorTranslator.ToHtml gives a color
    ''' name or #RRGGBB, e.g. "Yellow" for the default.
    ''' </summary>
    Private Sub Grid_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles Me.RowCreated
        If Me.MouseHoverRowHighlightEnabled Then
            If e.Row.RowType = DataControlRowType.DataRow Then
                e.Row.Attributes.Add("onmouseover", String.Format("this.originalstyle=this.style.backgroundColor;this.style.backgroundColor='{0}'", System.Drawing.ColorTranslator.ToHtml(Me.RowHighlightColor)))
                e.Row.Attributes.Add("onmouseout", "this.style.backgroundColor=this.originalstyle;")
            End If
        End If
    End Sub
End Class
