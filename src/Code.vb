Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net
Imports System.Net.Mail
Imports System.Data
Imports System.Drawing
Imports System.Web.Mail
Imports System.Web.Security

Imports skmControls2
Imports System.Data.SqlClient
Imports AjaxControlToolkit
Imports System.Text.RegularExpressions

'''<summary>
'''Modified RegisterUserForm control, which extends the System.Web.UI.WebControls.CreateUserWizard class.
'''</summary>
Public Class RegisterModified
    Inherits CreateUserWizard

    ''' <summary>
    ''' Read only by the CreatedUser handler, which stores it on the new membership record as the
    ''' text "1" (True) or "0" (False) in its Comment field.
    ''' </summary>
    Private _forceLoginChange As Boolean

    Public Property ForceLoginChange() As Boolean
        Get
            Return _forceLoginChange
        End Get
        Set(ByVal value As Boolean)
            _forceLoginChange = value
        End Set
    End Property

    Private _loginTrigger As Integer

    Public Property LoginTrigger() As Integer
        Get
            Return _loginTrigger
        End Get
        Set(ByVal value As Integer)
            _loginTrigger = value
        End Set
    End Property


    ''' <summary>
    ''' Runs after the wizard has created the account, so the user named by UserName already exists
    ''' and can be loaded. Either branch writes its Comment field and saves it straight away, so
    ''' every account made through this wizard carries an explicit "1" or "0" flag and never an
    ''' empty comment.
    ''' </summary>
    Private Sub RegisterModified_CreatedUser(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.CreatedUser

        Dim NewMembership As MembershipUser = Membership.GetUser(UserName)

        If ForceLoginChange Then
            NewMembership.Comment = "1"
            Membership.UpdateUser(NewMembership)
        Else
            NewMembership.Comment = "0"
            Membership.UpdateUser(NewMembership)

        End If

    End Sub
End Class

'''<summary>
'''Allows the creation of a Slider-based paging manager for a GridView.
'''</summary>
Public Class SliderPager
    Inherits skmControls2.GridView

    Private _ConfirmDeleteText As String

    ''' <summary>
    ''' The base pre-render runs first, then the sort arrow image URLs are assigned. These are fixed
    ''' absolute addresses and replace any values set in markup on every render.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)


        MyBase.OnPreRender(e)

        ArrowUpImageUrl = "http://www.sample-host.example/DynamicData/Content/Images/SortUp.gif"
        ArrowDownImageUrl = "http://www.sample-host.example/DynamicData/Content/Images/SortDown.gif"

    End Sub

    ''' <summary>
    ''' When empty or Nothing, OnRowDataBound adds no confirmation, and delete buttons post back
    ''' without a prompt.
    ''' </summary>
    Public Property ConfirmDeleteText() As String
        Get
            Return _ConfirmDeleteText
        End Get
        Set(ByVal value As String)
            _ConfirmDeleteText = value
        End Set
    End Property

    ''' <summary>
    ''' Paging and sorting are on by default and the pager goes on top. SliderPager_DataBound and
    ''' txtSlide_Changed read only TopPagerRow, so they depend on a top pager row existing.
    ''' </summary>
    Public Sub New()
        PagerSettings.Position = PagerPosition.Top
        AllowSorting = True
        AllowPaging = True

    End Sub



    'Handles displaying of delete confirmations
    Protected Overrides Sub OnRowDataBound(ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        ' The text is JavaScript-string-encoded before it goes into the confirm call, so quotes or
        ' line breaks in it can't end the script string early. If the browser dialog is cancelled,
        ' the handler returns false and the postback is stopped.
        If Not String.IsNullOrEmpty(ConfirmDeleteText) Then
            ' Only the row's first cell is searched, so a delete button placed in any other column
            ' gets no confirmation.
            Dim DeleteButton As LinkButton = FindDeleteButton(e.Row)
            If DeleteButton IsNot Nothing Then
                DeleteButton.OnClientClick = String.Format("return confirm('{0}');", HttpUtility.JavaScriptStringEncode(ConfirmDeleteText))
            End If
        End If

        ' The base call comes after the button is changed, so RowDataBound handlers on the page
        ' already see the OnClientClick value.
        MyBase.OnRowDataBound(e)
    End Sub



    ' Finds button with command name "Delete"

    Protected Overridable Function FindDeleteButton(ByVal row As GridViewRow) As LinkButton
        ' Only direct children of the cell that are LinkButtons are checked; a delete button
        ' nested in another control, or one of a different button type, is not found and Nothing
        ' is returned.
        Dim cell As TableCell = row.Cells(0)
        Dim result As LinkButton = Nothing

        result = ((From TestControl In cell.Controls.OfType(Of LinkButton)()
                  Where TestControl.CommandName = "Delete"
                  Select TestControl)).FirstOrDefault()

        Return result
    End Function


    ''' <summary>
    ''' Replaces the standard pager with one cell spanning every column. Inside it, a layout table
    ''' holds the page text box with its slider, the "Page x of y" label, a page-size list and the
    ''' total record count. The IDs given here are the ones SliderPager_DataBound and
    ''' txtSlide_Changed later find again.
    ''' </summary>
    Protected Overrides Sub InitializePager(ByVal row As GridViewRow, ByVal columnSpan As Integer, ByVal pagedDataSource As PagedDataSource)
        ' Instantiate TableCell to add
        Dim userCell As New TableCell()

        ' HTML table code here to make it easier to structure the output - a "cheat"
        userCell.Controls.Add(New LiteralControl("<table border='0'>"))
        userCell.Controls.Add(New LiteralControl("<tr><td>"))
        userCell.Controls.Add(New LiteralControl("Select a page:&nbsp;"))
        userCell.Controls.Add(New LiteralControl("</td>"))
        userCell.Controls.Add(New LiteralControl("<td>"))

        'Textbox that handles triggering the paging event when changed via the website.

        Dim pagerTextBox As New TextBox()
        pagerTextBox.ID = "txtSlide"
        ' AutoPostBack makes each change of the value, whether typed or set by the slider, post
        ' back and raise TextChanged, which switches the page.
        pagerTextBox.AutoPostBack = True
        ' The box shows a 1-based page number: PageIndex 0 is shown as 1.
        pagerTextBox.Text = Me.PageIndex + 1
        AddHandler pagerTextBox.TextChanged, AddressOf Me.txtSlide_Changed
        userCell.Controls.Add(pagerTextBox)

        'AJAX Slider functionality so end users can page via flicking a slider.
        Dim pagerSlider As New AjaxControlToolkit.SliderExtender()
        pagerSlider.ID = "ajaxSlider"
        ' The slider points at the text box by its ID, so the box and the slider move together.
        ' Its range is set later in SliderPager_DataBound, once PageCount is known.
        pagerSlider.TargetControlID = "txtSlide"
        pagerSlider.Orientation = AjaxControlToolkit.SliderOrientation.Horizontal
        userCell.Controls.Add(pagerSlider)


        userCell.Controls.Add(New LiteralControl("</td><td>"))

        'Label used to show data about the number of pages available.
        Dim pageLabel As New Label()
        pageLabel.ID = "lblPage"

        ' Example: PageIndex 2 with PageCount 7 gives "Page 3 of 7".
        pageLabel.Text = "<i>Page " & (Me.PageIndex + 1) & " of " & Me.PageCount & "</i>"
        userCell.Controls.Add(pageLabel)


        userCell.Controls.Add(New LiteralControl("</td><td>"))
        Dim title As Label
        'Label used when tracking pagesize
        title = New Label()
        title.Text = "Results per page: "
        userCell.Controls.Add(title)

        userCell.Controls.Add(New LiteralControl("</td><td>"))

        'Dropdown to allow someone to manipulate how much data to view at once
        Dim ddl As DropDownList
        ddl = New DropDownList()
        ddl.ID = "DropDownListPageSize"
        ' AutoPostBack makes a new selection post back straight away, where
        ' DropDownListPageSize_SelectedIndexChanged applies it.
        ddl.AutoPostBack = True
        ' hard-coding a few (for simplicity) - but could loop & allow for greater number
        ddl.Items.Add("5")
        ddl.Items.Add("10")
        ddl.Items.Add("15")
        ddl.Items.Add("20")
        AddHandler ddl.SelectedIndexChanged, AddressOf DropDownListPageSize_SelectedIndexChanged


        userCell.Controls.Add(ddl)

        userCell.Controls.Add(New LiteralControl("</td><td>"))
        Dim space As New Label()
        space.Text = "&nbsp;"
        userCell.Controls.Add(space)

        'Label used to show data about the number of records that are within the DataSet.
        Dim total As Label
        total = New Label()

        ' DataSourceCount is the row count of the whole data source, not only the rows shown on
        ' the current page.
        total.Text = "&nbsp;<i>" & pagedDataSource.DataSourceCount.ToString() + "&nbsp;record(s)&nbsp;found</i>"

        userCell.Controls.Add(total)

        userCell.Controls.Add(New LiteralControl("</td></tr>"))
        userCell.Controls.Add(New LiteralControl("</table>"))

        ' set span of ALL columns
        userCell.ColumnSpan = columnSpan
        ' add the TableCell to the GridViewRow/TableRow
        row.Cells.Add(userCell)

    End Sub

    ''' <summary>
    ''' Changes the 1-based number in the text box back to a 0-based index. For example, text "3"
    ''' sets PageIndex 2. The text has to hold a whole number for Int32.Parse to succeed.
    ''' </summary>
    Protected Sub txtSlide_Changed(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim top As GridViewRow = TopPagerRow

        ' there will be a single Cell - containing the PagerTemplate HTML
        Dim ctrl As TextBox = DirectCast(top.Cells(0).FindControl("txtSlide"), TextBox)

        Me.PageIndex = Int32.Parse(ctrl.Text) - 1

    End Sub

    ''' <summary>
    ''' Runs after each data bind, once PageCount is final. It fills in the pager parts that depend
    ''' on the bound data. If there is no top pager row, nothing is changed.
    ''' </summary>
    Private Sub SliderPager_DataBound(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataBound
        ' get the TopPagerRow GridViewRow
        Dim top As GridViewRow = TopPagerRow
        If top Is Nothing Then
            Exit Sub
        End If
        ' there will be a single Cell - containing the PagerTemplate HTML
        Dim ctrl As SliderExtender = DirectCast(top.Cells(0).FindControl("ajaxSlider"), SliderExtender)
        ' Slider range is 1 to PageCount with one step for each page, so with 7 pages it stops
        ' only on 1 through 7. These match the 1-based numbers in the text box.
        ctrl.Minimum = 1
        ctrl.Maximum = Me.PageCount
        ctrl.Steps = Me.PageCount

        ' get the Page number DDL
        Dim ddlList As DropDownList = DirectCast(top.Cells(0).FindControl("PageDropDownList"), DropDownList)
        ' get the Page size DDL
        Dim ddlSize As DropDownList = DirectCast(top.Cells(0).FindControl("DropDownListPageSize"), DropDownList)
        Dim item As ListItem
        Dim I As Integer
        ' The page-number list is filled only when a control with that ID is in the pager cell.
        ' One item is added for each page, and the current page is selected.
        If ddlList IsNot Nothing Then
            For I = 0 To Me.PageCount - 1

                item = New ListItem((I + 1).ToString())
                If I = Me.PageIndex Then
                    item.Selected = True
                End If
                ddlList.Items.Add(item)
            Next
        End If
        ' If the current PageSize isn't one of the fixed choices, it is added to the list so it
        ' can be selected. For example, PageSize 25 adds "25" after "20".
        If ddlSize.Items.FindByValue(Me.PageSize.ToString()) Is Nothing Then ddlSize.Items.Add(Me.PageSize.ToString())
        ddlSize.SelectedValue = Me.PageSize.ToString()


    End Sub

    ''' <summary>
    ''' Applies the chosen size, then binds again. PageIndex is noted before binding because binding
    ''' with the new size can change it.
    ''' </summary>
    Protected Sub DropDownListPageSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' set the new PageSize (cast sender correctly)
        Dim pageSizeList As DropDownList = DirectCast(sender, DropDownList)
        Me.PageSize = Convert.ToInt32(pageSizeList.SelectedValue)

        ' save current page index
        Dim pIndex As Integer = Me.PageIndex
        ' bind the GridView
        Me.DataBind()

        ' needed in some cases (i.e. PageSize change when deep paging)
        ' see: http://aspnet.4guysfromrolla.com/articles/040106-1.aspx
        If pIndex <> Me.PageIndex Then
            Me.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Kept in ViewState so the setting is still there on postbacks. It defaults to False when it
    ''' has never been set.
    ''' </summary>
    Public Property MouseHoverRowHighlightEnabled() As Boolean
        Get
            If Me.ViewState("MouseHoverRowHighlightEnabled") IsNot Nothing Then
                Return CType(Me.ViewState("MouseHoverRowHighlightEnabled"), Boolean)
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            Me.ViewState("MouseHoverRowHighlightEnabled") = value
        End Set
    End Property

    ''' <summary>
    ''' Also kept in ViewState and used only by SliderPager_DataBound's sibling RowCreated handler.
    ''' If it has never been set, Yellow is used.
    ''' </summary>
    Public Property RowHighlightColor() As System.Drawing.Color
        Get
            If Me.ViewState("RowHighlightColor") IsNot Nothing Then
                Return CType(Me.ViewState("RowHighlightColor"), System.Drawing.Color)
            End If
            ' default to Yellow
            Return System.Drawing.Color.Yellow
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ViewState("RowHighlightColor") = value
        End Set
    End Property

    ''' <summary>
    ''' Adds the hover scripts when each row is created, and only to data rows, so header, footer
    ''' and pager rows don't change colour.
    ''' </summary>
    Private Sub SliderPager_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles Me.RowCreated
        If MouseHoverRowHighlightEnabled Then
            If e.Row.RowType = DataControlRowType.DataRow Then

                ' The row's own background is saved on the element before it is changed, so
                ' onmouseout can put it back. ColorTranslator.ToHtml gives a known colour as its
                ' name and any other colour as #RRGGBB.
                e.Row.Attributes.Add("onmouseover", String.Format("this.originalstyle=this.style.backgroundColor;this.style.backgroundColor='{0}'", ColorTranslator.ToHtml(RowHighlightColor)))

                e.Row.Attributes.Add("onmouseout", "this.style.backgroundColor=this.originalstyle;")
            End If
        End If
    End Sub

End Class

'''<summary>
'''Helps create a Tabview Container.
'''</summary>
Public Class Tabs
    Inherits TabContainer

    <Description("The Skin/face of the Tabview Container.")> _
    Private _Face As MyFace

    Public Property Face() As MyFace
        Get
            Return _Face
        End Get
        Set(ByVal value As MyFace)
            _Face = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the Face choice as a CSS class on Load, so it replaces any CssClass set earlier.
    ''' </summary>
    Private Sub tabs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Post it to the ModifyTheme
        If Face <> Nothing Then
            ' A Face value not listed here leaves CssClass as it was.
            Select Case Face
                Case MyFace.Opera
                    CssClass = "ajax__tab_opera-theme"
                Case MyFace.YUI
                    CssClass = "ajax__tab_yuitabview-theme"
                Case MyFace.XP
                    CssClass = "ajax__tab_xp-theme"
                Case MyFace.Tech
                    CssClass = "ajax__tab_technorati-theme"
                Case MyFace.MSN
                    CssClass = "ajax__tab_msngallery-theme"
                Case MyFace.IE
                    CssClass = "ajax__tab_ie-theme"
                Case MyFace.JQuery
                    CssClass = "ajax__tab_jquery-theme"
            End Select

        Else

            ' Default
            CssClass = "ajax__tab_xp-theme"
        End If

    End Sub

End Class

'''<summary>
'''Treeview that works activly with a Data Source that contains two fieldnames which are parent/child
'''related via a primary key. It determines how deep (layers) the tree should be and dictates hierarchy
'''through the nodes.
'''</summary>
Public Class TreeViewDataBound
    Inherits TreeView

    Private _SqlSourceID As String

    ''' <summary>
    ''' Passed straight to SqlConnection, so it must be a connection string and not the ID of a data
    ''' source control.
    ''' </summary>
    Public Property SqlSourceID() As String
        Get
            Return _SqlSourceID
        End Get
        Set(ByVal value As String)
            _SqlSourceID = value
        End Set

    End Property

    Private _SqlStatementPrimaryNode As String
    Public Property SqlStatementPrimaryNode() As String
        Get
            Return _SqlStatementPrimaryNode
        End Get
        Set(ByVal value As String)
            _SqlStatementPrimaryNode = value
        End Set
    End Property

    Private _SqlStatementSecondaryNode As String
    Public Property SqlStatementSecondaryNode() As String
        Get
            Return _SqlStatementSecondaryNode
        End Get
        Set(ByVal value As String)
            _SqlStatementSecondaryNode = value
        End Set
    End Property


    Private _PrimaryKeyField As String

    ''' <summary>
    ''' Names the key column, which must exist under the same name in both query results; the
    ''' relation between them is built from it.
    ''' </summary>
    Public Property PrimaryKeyField() As String
        Get
            Return _PrimaryKeyField
        End Get
        Set(ByVal value As String)
            _PrimaryKeyField = value
        End Set
    End Property

    Private _PrimaryField As String

    Public Property PrimaryField() As String
        Get
            Return _PrimaryField
        End Get
        Set(ByVal value As String)
            _PrimaryField = value
        End Set
    End Property

    Private _SecondaryField As String

    Public Property SecondaryField() As String
        Get
            Return _SecondaryField
        End Get
        Set(ByVal value As String)
            _SecondaryField = value
        End Set
    End Property

    Private _ExpandedChildren As Boolean

    Public Property ExpandedChildren() As Boolean
        Get
            Return _ExpandedChildren
        End Get
        Set(ByVal value As Boolean)
            _ExpandedChildren = value
        End Set
    End Property


    ''' <summary>
    ''' Rebuilds the tree from the database on every Load. It runs the parent query and the child
    ''' query into one DataSet, joins their rows on PrimaryKeyField, then adds one root node for
    ''' each parent row and one child node for each matching child row. The tree only ever has two
    ''' levels.
    ''' </summary>
    Private Sub TreeViewDataBound_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim cn As New SqlConnection(SqlSourceID)
        Dim ds As New DataSet()
        Dim daProcedures As New SqlDataAdapter(SqlStatementPrimaryNode, cn)
        Dim daParameters As New SqlDataAdapter(SqlStatementSecondaryNode, cn)

        ' Fill opens the closed connection itself and closes it again when done, so the two
        ' queries run one after the other on the same connection.
        daProcedures.Fill(ds, "dtPrimary")
        daParameters.Fill(ds, "dtSecondary")

        cn.Close()

        ' A relation made this way also, by default, adds constraints: parent key values must be
        ' unique and every child key must match a parent. Data that breaks these makes this call
        ' throw.
        ds.Relations.Add("ProcedureSubFill", ds.Tables("dtPrimary").Columns(PrimaryKeyField), _
     ds.Tables("dtSecondary").Columns(PrimaryKeyField))

        Dim drProcedures As DataRow
        Dim drParameter As DataRow
        Dim nodeP As TreeNode
        Dim nodeC As TreeNode

        ' Nodes are cleared first so that a reload doesn't add the same rows again.
        Me.Nodes.Clear()
        For Each drProcedures In ds.Tables("dtPrimary").Rows

            ' Create Parent Node

            nodeP = New TreeNode()
            nodeP.Text = CType(drProcedures(PrimaryField), String)

            ' Add to Treeview
            Me.Nodes.Add(nodeP)

            ' Iterate through Child's
            For Each drParameter In drProcedures.GetChildRows("ProcedureSubFill")

                ' Create Child node
                nodeC = New TreeNode()
                nodeC.Text = CType(drParameter(SecondaryField), String)

                ' Add to Treeview
                nodeP.ChildNodes.Add(nodeC)

                ' Expand Primary's?
                If ExpandedChildren = False Then
                    nodeP.Expanded = False
                Else
                    nodeP.Expanded = ExpandedChildren
                End If


            Next

        Next

        ds.Dispose()
        daProcedures.Dispose()
        daParameters.Dispose()
        cn.Close()
        cn.Dispose()

    End Sub

End Class

'''<summary>
'''Modifies a Button so it can contain a FileUpload control and a Label so a file
'''can be uploaded to the server.
'''</summary>
Public Class UploadButton
    Inherits Button

    Private _fileUploadSource As FileUpload

    Public Property FileUploadSource() As FileUpload
        Get
            Return _fileUploadSource
        End Get
        Set(ByVal value As FileUpload)
            _fileUploadSource = value
        End Set
    End Property

    Private _FileLocation As String
    Public Property FileLocation() As String
        Get
            Return _FileLocation
        End Get
        Set(ByVal value As String)
            _FileLocation = value
        End Set
    End Property

    Private _SuccessMessage As String

    Public Property SuccessMessage() As String
        Get
            Return _SuccessMessage
        End Get
        Set(ByVal value As String)
            _SuccessMessage = value
        End Set
    End Property

    Private _MessageLabel As Label
    Public Property MessageLabel() As Label
        Get
            Return _MessageLabel
        End Get
        Set(ByVal value As Label)
            _MessageLabel = value
        End Set
    End Property

    Private _UploadType As UploadValidate
    Public Property UploadType() As UploadValidate
        Get
            Return _UploadType
        End Get
        Set(ByVal value As UploadValidate)
            _UploadType = value
        End Set
    End Property

    Private _MinSize As Integer

    Public Property MinSize() As Integer
        Get
            Return _MinSize
        End Get
        Set(ByVal value As Integer)
            _MinSize = value
        End Set
    End Property

    Private _MaxSize As Integer
    Public Property MaxSize() As Integer
        Get
            Return _MaxSize
        End Get
        Set(ByVal value As Integer)
            _MaxSize = value
        End Set
    End Property


    ''' <summary>
    ''' Does nothing when no file was posted. Otherwise it checks the file against UploadType and
    ''' the size limits, writes the first failing reason to MessageLabel, and saves the file only if
    ''' all checks pass. FileUploadSource and MessageLabel must be set before a click.
    ''' </summary>
    Private Sub UploadButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click


        ' Set validity
        Dim fileUpload As FileUpload = FileUploadSource
        ' The file name is added directly to this string, so it must already end with a path
        ' separator.
        Dim path As String = FileLocation
        Dim strContentType As String
        Dim intSize As Integer

        ' validate file uploader
        If fileUpload.HasFile Then


            intSize = fileUpload.PostedFile.ContentLength
            strContentType = fileUpload.PostedFile.ContentType

            Select Case (UploadType)

                Case UploadValidate.None
                    ' A limit of 0 turns that check off. For example, with MinSize 1024 and
                    ' MaxSize 0, a 500-byte file is rejected as too small and any larger file is
                    ' accepted.
                    If MinSize > 0 AndAlso intSize < MinSize Then
                        MessageLabel.Text = String.Format("Minimum Size Exceeded.<br />File size is {0} bytes, but the smallest file allowed is " & MinSize, intSize)
                    ElseIf MaxSize <> 0 AndAlso intSize > MaxSize Then
                        MessageLabel.Text = String.Format("Maximum Size Exceeded.<br />File size is {0} bytes, but the largest file allowed is " & MaxSize, intSize)
                    Else

                        MessageLabel.Text = ""

                        Dim strName As String = fileUpload.PostedFile.FileName
                        ' This matches only names with at least two backslashes. The greedy groups
                        ' split at the last backslash and the last dot: "C:\docs\my.report.pdf"
                        ' gives group 1 "my.report" and group 2 "pdf". Names without such a path,
                        ' like "report.pdf", go through the Else branch.
                        Dim strPattern As String = "\\(?:.+)\\(.+)\.(.+)"
                        Dim strRegEx As Regex = New Regex(strPattern)
                        Dim mStrMatch As Match = strRegEx.Match(strName)

                        Dim strFilename As String
                        If mStrMatch.Success Then
                            Dim strExtension As String = mStrMatch.Groups(2).Captures(0).ToString
                            Dim strItem As String = mStrMatch.Groups(1).Captures(0).ToString
                            ' GetFileName drops any remaining directory part, so the name is
                            ' always saved in FileLocation itself and not in a folder given by the
                            ' client.
                            strFilename = System.IO.Path.GetFileName(strItem & "." & strExtension)
                        Else
                            strFilename = System.IO.Path.GetFileName(strName)
                        End If


                        ' SuccessMessage is shown only after SaveAs returns. If saving throws, the
                        ' label stays empty from the line before.
                        fileUpload.PostedFile.SaveAs(path & strFilename)
                        MessageLabel.Text = SuccessMessage
                    End If
                Case UploadValidate.Image
                    ' The content type comes from the browser, so the file name extension is
                    ' checked separately in the next branch. A file passes only when both the type
                    ' and the extension are GIF or JPEG.
                    If (Not strContentType.Equals("image/gif")) AndAlso (Not strContentType.Equals("image/jpeg")) AndAlso (Not strContentType.Equals("image/jpg")) AndAlso (Not strContentType.Equals("image/pjpeg")) Then
                        MessageLabel.Text = String.Format("File type is {0}, but only GIF or JPEG files are acceptable.", fileUpload.PostedFile.ContentType)
                    ElseIf Not Regex.IsMatch(fileUpload.PostedFile.FileName, "\.(gif|jpe?g)$", RegexOptions.IgnoreCase) Then
                        ' The client-supplied file name is HTML-encoded because the label shows it
                        ' as markup.
                        MessageLabel.Text = String.Format("File name is {0}, but only GIF or JPEG files are acceptable.", HttpUtility.HtmlEncode(fileUpload.PostedFile.FileName))
                    ElseIf MinSize > 0 AndAlso intSize < MinSize Then
                        MessageLabel.Text = String.Format("Minimum Size Exceeded.<br />File size is {0} bytes, but the smallest file allowed is " & MinSize, intSize)
                    ElseIf MaxSize <> 0 AndAlso intSize > MaxSize Then
                        MessageLabel.Text = String.Format("Maximum Size Exceeded.<br />File size is {0} bytes, but the largest file allowed is " & MaxSize, intSize)
                    Else
                        ' Set success message
                        MessageLabel.Text = ""

                        Dim strName As String = fileUpload.PostedFile.FileName
                        Dim strPattern As String = "\\(?:.+)\\(.+)\.(.+)"
                        Dim strRegEx As Regex = New Regex(strPattern)
                        Dim mStrMatch As Match = strRegEx.Match(strName)

                        Dim strFilename As String
                        If mStrMatch.Success Then
                            Dim strExtension As String = mStrMatch.Groups(2).Captures(0).ToString
                            Dim strItem As String = mStrMatch.Groups(1).Captures(0).ToString
                            strFilename = System.IO.Path.GetFileName(strItem & "." & strExtension)
                        Else
                            strFilename = System.IO.Path.GetFileName(strName)
                        End If

                        fileUpload.PostedFile.SaveAs(path & strFilename)
                        MessageLabel.Text = SuccessMessage

                    End If
                Case UploadValidate.Document
                    ' The document branch checks in the same order as the image branch: content
                    ' type, then extension, then minimum size, then maximum size. Only the message
                    ' for the first failing check is shown.
                    If (Not strContentType.Equals("application/msword")) AndAlso (Not strContentType.Equals("application/pdf")) AndAlso (Not strContentType.Equals("application/rtf")) AndAlso (Not strContentType.Equals("application/doc")) AndAlso (Not strContentType.Equals("application/vnd.ms-excel")) AndAlso (Not strContentType.Equals("text/plain")) Then
                        MessageLabel.Text = String.Format("File type is {0}, but only Word, PDF, RTF, Text and Excel files are acceptable.", fileUpload.PostedFile.ContentType)
                    ElseIf Not Regex.IsMatch(fileUpload.PostedFile.FileName, "\.(doc|pdf|rtf|txt|xls|csv)$", RegexOptions.IgnoreCase) Then
                        MessageLabel.Text = String.Format("File name is {0}, but only Word, PDF, RTF, Text and Excel files are acceptable.", HttpUtility.HtmlEncode(fileUpload.PostedFile.FileName))
                    ElseIf MinSize > 0 AndAlso intSize < MinSize Then
                        MessageLabel.Text = String.Format("Minimum Size Exceeded.<br />File size is {0} bytes, but the smallest file allowed is " & MinSize, intSize)
                    ElseIf MaxSize <> 0 AndAlso intSize > MaxSize Then
                        MessageLabel.Text = String.Format("Maximum Size Exceeded.<br />File size is {0} bytes, but the largest file allowed is " & MaxSize, intSize)
                    Else
                        MessageLabel.Text = ""

                        Dim strName As String = fileUpload.PostedFile.FileName
                        Dim strPattern As String = "\\(?:.+)\\(.+)\.(.+)"
                        Dim strRegEx As Regex = New Regex(strPattern)
                        Dim mStrMatch As Match = strRegEx.Match(strName)

                        Dim strFilename As String
                        If mStrMatch.Success Then
                            Dim strExtension As String = mStrMatch.Groups(2).Captures(0).ToString
                            Dim strItem As String = mStrMatch.Groups(1).Captures(0).ToString
                            strFilename = System.IO.Path.GetFileName(strItem & "." & strExtension)
                        Else
                            strFilename = System.IO.Path.GetFileName(strName)
                        End If

                        fileUpload.PostedFile.SaveAs(path & strFilename)
                        MessageLabel.Text = SuccessMessage
                    End If
            End Select
        End If


    End Sub
End Class

'''<summary>
'''Grabs a Whois Databoard for a given site (beta)
'''</summary>
Public Class WhoIs
    Inherits Panel


    ''' <summary>
    ''' Builds the search form again on each Load. Dynamic controls must exist with the same IDs
    ''' before postback events are raised, so that the button's Click reaches btnQuery_Click and
    ''' FindControl can find the text box and label.
    ''' </summary>
    Private Sub WhoIs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim lblDirections As New Label
        lblDirections.Text = "<h5>Search Domain Name</h5><h6>(e.g. 'sampledomain' or 'sampledomain.example')</h6>"
        Me.Controls.Add(lblDirections)

        Dim txtSearch As New TextBox
        txtSearch.ID = "txtSearch"
        Me.Controls.Add(txtSearch)

        Dim btnQuery As New Button
        btnQuery.ID = "btnQuery"
        btnQuery.Text = "Search Domain"
        AddHandler btnQuery.Click, AddressOf btnQuery_Click
        Me.Controls.Add(btnQuery)

        Dim line As New Label
        line.Text = "<hr />"
        Me.Controls.Add(line)

        Dim lblResults As New Label
        lblResults.ID = "lblResults"
        Me.Controls.Add(lblResults)

        ' Clicking in the search box clears it in the browser.
        txtSearch.Attributes.Add("onclick", "this.value='';")
    End Sub

    ''' <summary>
    ''' Downloads the lookup page for the typed domain, then shows only the text from the first
    ''' matching paragraph. A WebException from the download is shown as its message; any other
    ''' error from the download is not caught here.
    ''' </summary>
    Private Sub btnQuery_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strWhois As String

        Dim txtSearch As TextBox = CType(Me.FindControl("txtSearch"), TextBox)
        Dim lblResults As Label = CType(Me.FindControl("lblResults"), Label)

        Try
            ' The search text is escaped, so spaces, "&" or "?" in it stay inside the query value
            ' and don't change the request address.
            Dim strTargetPage As String = "http://www.directnic.com/whois/index.php?query=" & Uri.EscapeDataString(txtSearch.Text)
            Dim wcWhois As WebClient = New WebClient()
            Dim arrWhoisInfo As Byte() = wcWhois.DownloadData(strTargetPage)
            ' The bytes are decoded with the system's default code page, not one taken from the
            ' response.
            strWhois = System.Text.Encoding.Default.GetString(arrWhoisInfo)
        Catch ex As WebException
            lblResults.Text = ex.Message
            Exit Sub
        End Try

        Try

            Dim strStart As String
            Dim strEnd As String

            strStart = "<p class=""text12"">"
            strEnd = "</p>"

            ' The lazy match with a lookahead takes the text between the first '<p
            ' class="text12">' and the next '</p>'. Singleline lets that text cover several lines.
            Dim myPattern As String = strStart & "(?<MYDATA>.*?(?=" & strEnd & "))"
            Dim rx As New Regex(myPattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)

            Dim m As Match = rx.Match(strWhois)
            lblResults.Text = m.Groups("MYDATA").Value & "<br>"
            ' With no match the group value is empty, so the label holds only "<br>" (4
            ' characters) and this message replaces it. Any result shorter than 10 characters,
            ' "<br>" included, is treated the same way.
            If lblResults.Text.Length < 10 Then
                lblResults.Text = "Information about this domain is not available !!"
            End If
        Catch
            lblResults.Text = "Sorry the whois information is currently not available !!"
        End Try

    End Sub

End Class
