<%@ Page Language="C#" AutoEventWireup="false" Inherits="Example.Data" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ALSATRO data controls</title><link rel="stylesheet" href="site.css" /></head>
<body>
<form id="form1" runat="server">
    <asp:SqlDataSource ID="PeopleSource" runat="server" ConnectionString="<%$ ConnectionStrings:Example %>"
        SelectCommand="SELECT Id, Name, City FROM People ORDER BY Id" DeleteCommand="DELETE FROM People WHERE Id = @Id">
        <DeleteParameters><asp:Parameter Name="Id" Type="Int64" /></DeleteParameters>
    </asp:SqlDataSource>

    <h2>Grid</h2>
    <ALSATRO:Grid ID="PeopleGrid" runat="server" DataSourceID="PeopleSource" DataKeyNames="Id" AutoGenerateColumns="false" PageSize="8"
        ConfirmDeleteText="Delete this person's row?" MouseHoverRowHighlightEnabled="true" RowHighlightColor="LightBlue">
        <Columns>
            <asp:CommandField ShowDeleteButton="true" />
            <asp:BoundField DataField="Id" HeaderText="Id" SortExpression="Id" />
            <asp:BoundField DataField="Name" HeaderText="Name" SortExpression="Name" />
            <asp:BoundField DataField="City" HeaderText="City" SortExpression="City" />
        </Columns>
    </ALSATRO:Grid>

    <h2>SliderPager</h2>
    <ALSATRO:SliderPager ID="PeopleSlider" runat="server" DataSourceID="PeopleSource" DataKeyNames="Id" AutoGenerateColumns="false"
        PageSize="4" ConfirmDeleteText="Delete this person's row?" MouseHoverRowHighlightEnabled="true">
        <Columns>
            <asp:CommandField ShowDeleteButton="true" />
            <asp:BoundField DataField="Name" HeaderText="Name" SortExpression="Name" />
            <asp:BoundField DataField="City" HeaderText="City" SortExpression="City" />
        </Columns>
    </ALSATRO:SliderPager>

    <h2>GridSearchBox</h2>
    <asp:TextBox ID="SearchText" runat="server" />
    <ALSATRO:GridSearchBox ID="SearchButton" runat="server" Text="Search" SqlSourceID="<%$ ConnectionStrings:Example %>" TableName="People" SearchField="Name" />
    <asp:GridView ID="SearchResults" runat="server" />

    <h2>TreeViewDataBound</h2>
    <ALSATRO:TreeViewDataBound ID="CategoryTree" runat="server" SqlSourceID="<%$ ConnectionStrings:Example %>"
        SqlStatementPrimaryNode="SELECT CategoryId, CategoryName FROM Categories ORDER BY CategoryId"
        SqlStatementSecondaryNode="SELECT CategoryId, ProductName FROM Products ORDER BY ProductName"
        PrimaryKeyField="CategoryId" PrimaryField="CategoryName" SecondaryField="ProductName" ExpandedChildren="true" />
</form>
</body>
</html>
