' A button that, when clicked, searches one column of a database table for the text in a linked
' text box and binds the matching rows to a linked grid. All five properties must be set before a
' click. SqlSourceID is used directly as the connection string, TableName and SearchField go into
' the SQL text, and SourceCriteria and GridName are the source and target controls.
Imports System.Data.SqlClient

Public Class GridSearchBox
    Inherits System.Web.UI.WebControls.Button

    Private _SqlSourceID As String
    Public Overloads Property SqlSourceID() As String
        Get
            Return _SqlSourceID
        End Get
        Set(ByVal value As String)
            _SqlSourceID = value
        End Set
    End Property

    Private _TableName As String
    Public Overloads Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal value As String)
            _TableName = value
        End Set
    End Property

    Private _SearchField As String
    Public Overloads Property SearchField() As String
        Get
            Return _SearchField
        End Get
        Set(ByVal value As String)
            _SearchField = value
        End Set
    End Property

    Private _SourceCriteria As System.Web.UI.WebControls.TextBox
    Public Overloads Property SourceCriteria() As System.Web.UI.WebControls.TextBox
        Get
            Return _SourceCriteria
        End Get
        Set(ByVal value As System.Web.UI.WebControls.TextBox)
            _SourceCriteria = value
        End Set
    End Property

    Private _GridName As System.Web.UI.WebControls.GridView
    Public Overloads Property GridName() As System.Web.UI.WebControls.GridView
        Get
            Return _GridName
        End Get
        Set(ByVal value As System.Web.UI.WebControls.GridView)
            _GridName = value
        End Set
    End Property

    Private Sub GridSearchBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Surrounding spaces are trimmed first. Blank or all-space input runs no query and instead
        ' writes a prompt into the text box.
        Dim searchstring As String = Trim(SourceCriteria.Text)
        If Len(searchstring) > 0 Then
            Dim sqlQuery As String
            Dim objConn As New SqlConnection(SqlSourceID)
            sqlQuery = "SELECT * FROM " + TableName + " WHERE " + SearchField + " LIKE @SearchText ORDER BY " + SearchField + ";"
            Dim objCmd As New SqlCommand(sqlQuery, objConn)
            ' The search text is wrapped in % wildcards, so "ann" matches any value containing
            ' "ann". The matches are ordered by the searched column.
            objCmd.Parameters.AddWithValue("@SearchText", "%" + searchstring + "%")
            Dim objDataAdapter As New SqlDataAdapter(objCmd)
            Dim objDataSet As New DataSet
            ' Fill opens a closed connection itself and closes it again afterwards, which is why
            ' there is no explicit Open.
            objDataAdapter.Fill(objDataSet)
            ' The whole DataSet is assigned, and the grid binds to its first table.
            GridName.DataSource = objDataSet
            GridName.DataBind()
            objConn.Close()

        Else
            SourceCriteria.Text = "Enter Search Here"
        End If
    End Sub

End Class
