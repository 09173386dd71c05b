Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The data controls of Data.aspx, on the seed data served by the SQL Server stand-in.</summary>
Public Class DataControlsTests

    ''' <summary>The posted name of the control whose name ends with the given ID.</summary>
    Private Shared Function Field(b As Browser, id As String) As String
        ' Builds a pattern that captures the whole value of the first name attribute ending in "$"
        ' followed by the ID, so it finds controls inside a naming container such as
        ' "PeopleSlider$ctl01$DropDownListPageSize". The ID goes into the pattern unescaped, so
        ' any regex characters in it act as pattern syntax. With no match the group's value is an
        ' empty string, and the caller posts under an empty name.
        Return Regex.Match(b.Html, "name=""([^""]*\$" & id & ")""").Groups(1).Value
    End Function

    ''' <summary>
    ''' An image button reports its click as two fields, name.x and name.y, holding the click
    ''' coordinates. Posting both at 1,1 is read as a click on that button, and the page HTML after
    ''' the postback is returned.
    ''' </summary>
    Private Shared Function Click(b As Browser, imageButton As String) As String
        Dim name = Field(b, imageButton)
        Return b.Post({name & ".x", "1", name & ".y", "1"})
    End Function

    <Fact>
    Public Sub Grid_pager_moves_between_pages_and_changes_the_page_size()
        Dim b As New Browser()
        ' The grid starts at page size 8 and 23 records, and 23/8 rounds up to 3 pages.
        Assert.Contains(">Page 1 of 3</span>", b.Open("Data.aspx"))
        Assert.Contains("<option selected=""selected"" value=""8"">8</option>", b.Html)
        ' Naming the drop-down as __EVENTTARGET and posting its new value "2" imitates its
        ' auto-postback, which jumps to page 2.
        b.Post({"__EVENTTARGET", Field(b, "PageDropDownList"), Field(b, "PageDropDownList"), "2"})
        Assert.Contains(">Page 2 of 3</span>", b.Html)
        ' At 8 rows a page, page 2 holds records 9 to 16, so record 11 shows only after the jump.
        Assert.Contains("<td>11</td><td>Sofia Rossi</td>", b.Html)
        Assert.Contains("<option selected=""selected"" value=""2"">2</option>", b.Html)
        ' Each click starts from the page left by the previous step: Next goes from 2 to 3, First
        ' goes to 1, then Last goes to 3.
        Assert.Contains(">Page 3 of 3</span>", Click(b, "ImageButtonNext"))
        Assert.Contains(">Page 1 of 3</span>", Click(b, "ImageButtonFirst"))
        Assert.Contains(">Page 3 of 3</span>", Click(b, "ImageButtonLast"))
        ' At size 20 there are only ceil(23/20) = 2 pages, so the test expects page 2 of 2 after
        ' leaving page 3.
        b.Post({"__EVENTTARGET", Field(b, "DropDownListPageSize"), Field(b, "DropDownListPageSize"), "20"})
        Assert.Contains(">Page 2 of 2</span>", b.Html)
        Assert.Contains("<option selected=""selected"" value=""20"">20</option>", b.Html)
    End Sub

    <Fact>
    Public Sub Grid_confirms_and_deletes_a_row_and_counts_the_records()
        Dim b As New Browser()
        b.Open("Data.aspx")
        ' The last page at size 8 holds records 17 to 23, seven rows, so the last row has index 6
        ' on that page.
        Assert.Contains("<span>23&nbsp;record(s)&nbsp;found<br /></span>", Click(b, "ImageButtonLast"))
        ' The confirm runs only in the browser, and the postback argument carries the
        ' page-relative row index 6, not the record number 23.
        Assert.Contains("<a onclick=""return confirm(&#39;Delete this person\u0027s row?&#39;);"" href=""javascript:__doPostBack(&#39;PeopleGrid&#39;,&#39;Delete$6&#39;)"">Delete</a></td><td>23</td><td>Zoe Grant</td>", b.Html)
        ' Posting the __doPostBack target and argument directly skips the client confirm, as if
        ' the user had accepted it.
        b.Post({"__EVENTTARGET", "PeopleGrid", "__EVENTARGUMENT", "Delete$6"})
        Assert.Contains("<span>22&nbsp;record(s)&nbsp;found<br /></span>", b.Html)
        ' A fresh Open shows that the delete outlasts the postback that made it.
        Assert.DoesNotContain("Zoe Grant", b.Open("Data.aspx"))
    End Sub

    <Fact>
    Public Sub Grid_sorts_with_an_arrow_on_the_sorted_column_and_highlights_hovered_rows()
        Dim b As New Browser()
        ' Each row saves its background color on mouse-over and restores it on mouse-out.
        Assert.Contains("<tr onmouseover=""this.originalstyle=this.style.backgroundColor;this.style.backgroundColor=&#39;LightBlue&#39;"" onmouseout=""this.style.backgroundColor=this.originalstyle;"">", b.Open("Data.aspx"))
        ' The first sort of a column is ascending, which the SortUp arrow on the Name header
        ' marks.
        b.Post({"__EVENTTARGET", "PeopleGrid", "__EVENTARGUMENT", "Sort$Name"})
        Assert.Contains("Sort$Name&#39;)"">Name</a><img src=""http://www.site.example/DynamicData/Content/Images/SortUp.gif"" /></th>", b.Html)
        ' Matches takes a regex, so "$" and ")" are escaped. Row index 0 is the first row of the
        ' sorted page.
        Assert.Matches("Delete\$0&#39;\)"">Delete</a></td><td>15</td><td>ANNIKA Berg</td>", b.Html)
        ' Sorting the same column again flips the order, and the arrow becomes SortDown.
        b.Post({"__EVENTTARGET", "PeopleGrid", "__EVENTARGUMENT", "Sort$Name"})
        Assert.Contains(">Name</a><img src=""http://www.site.example/DynamicData/Content/Images/SortDown.gif"" /></th>", b.Html)
    End Sub

    <Fact>
    Public Sub SliderPager_moves_to_the_typed_page_and_changes_the_page_size()
        Dim b As New Browser()
        ' The slider pager's own default size is 4, and ceil(23/4) = 6 pages.
        Assert.Contains("<i>Page 1 of 6</i>", b.Open("Data.aspx"))
        Assert.Contains("<option selected=""selected"" value=""4"">4</option>", b.Html)
        ' The range input's bounds follow the page count, from 1 to 6.
        Assert.Contains("<input type=""range"" id=""PeopleSlider_ctl01_ajaxSlider_-1"" min=""1"" max=""6"" step=""1"" value=""1""", b.Html)
        ' Posting the slider's text box as the event target with "3" moves to the typed page.
        b.Post({"__EVENTTARGET", "PeopleSlider$ctl01$txtSlide", "PeopleSlider$ctl01$txtSlide", "3"})
        Assert.Contains("<i>Page 3 of 6</i>", b.Html)
        Assert.Contains("<td>Sofia Rossi</td>", b.Html)
        b.Post({"__EVENTTARGET", "PeopleSlider$ctl01$DropDownListPageSize", "PeopleSlider$ctl01$DropDownListPageSize", "10"})
        ' At size 10 there are ceil(23/10) = 3 pages, so page 3 still exists and stays current.
        Assert.Contains("<i>Page 3 of 3</i>", b.Html)
    End Sub

    ''' <summary>
    ''' Each search uses a new Browser, so no earlier postback state carries over.
    ''' </summary>
    Private Shared Function Search(text As String) As String
        Dim b As New Browser()
        b.Open("Data.aspx")
        Return b.Post({"SearchText", text, "SearchButton", "Search"})
    End Function

    <Fact>
    Public Sub GridSearchBox_finds_the_text_anywhere_in_the_field_case_aside()
        Dim html = Search("ann")
        ' Cutting the HTML at the results table keeps the main grid's rows out of the regex. If
        ' the table is missing, IndexOf gives -1 and Substring throws, so the test fails.
        Dim results = html.Substring(html.IndexOf("id=""SearchResults"""))
        Dim names = Regex.Matches(results, "<td>\d+</td><td>([^<]*)</td>").Select(Function(m) m.Groups(1).Value)
        ' "ann" is expected in the middle of names and in upper case as well, and the results must
        ' come in exactly this order.
        Assert.Equal({"ANNIKA Berg", "Hannah Price", "Joanne Carter"}, names)
    End Sub

    <Fact>
    Public Sub GridSearchBox_runs_no_query_for_blank_input()
        Dim html = Search("   ")
        ' Whitespace-only input counts as blank: the box goes back to its prompt text.
        Assert.Contains("<input type=""text"" value=""Enter Search Here"" name=""SearchText"" id=""SearchText"" />", html)
        Assert.DoesNotContain("id=""SearchResults""", html)
    End Sub

    <Fact>
    Public Sub TreeViewDataBound_puts_each_parent_over_its_own_children_once()
        Dim b As New Browser()
        b.Open("Data.aspx")
        ' The tree is read after a postback that re-sorts the grid, so its shape must not follow
        ' the grid's row order.
        b.Post({"__EVENTTARGET", "PeopleGrid", "__EVENTARGUMENT", "Sort$City"})
        ' Node IDs are index paths: "1_2" is the third child of the second root. Each ID is paired
        ' with its text into one comma-joined string.
        Dim nodes = String.Join(",", Regex.Matches(b.Html, "id=""CategoryTree_([\d_]+)_txt""[^>]*>([^<]*)<").Select(Function(m) m.Groups(1).Value & "=" & m.Groups(2).Value))
        ' Each parent appears once, followed by only its own children.
        Assert.Equal("0=Fruit,0_0=Apple,0_1=Pear,1=Vegetables,1_0=Carrot,1_1=Leek,1_2=Onion,2=Bread,2_0=Rye loaf", nodes)
    End Sub

End Class
