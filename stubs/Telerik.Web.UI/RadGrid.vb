' Stand-in for the grid of the commercial Telerik.Web.UI suite, which no registry here serves.
' It raises NeedDataSource when it first needs data and on each Rebind, instantiates each column's
' ItemTemplate once per row and renders an HTML table with a header row. Paging, sorting, filtering,
' resizing and skins are accepted in the markup and do nothing.

Public Class GridNeedDataSourceEventArgs
    Inherits EventArgs
End Class

<ParseChildren(True), PersistChildren(False)>
Public Class RadGrid
    Inherits WebControl
    Implements INamingContainer

    Private bound As Boolean

    Public Event NeedDataSource(ByVal sender As Object, ByVal e As GridNeedDataSourceEventArgs)

    Public Property DataSource As Object
    Public Property Skin As String
    ''' <summary>
    ''' Stored but ignored here: every data item renders as a row, while the Telerik grid shows
    ''' PageSize rows per page when paging is on.
    ''' </summary>
    Public Property AllowPaging As Boolean
    Public Property PageSize As Integer
    ''' <summary>
    ''' Ignored here, while the Telerik grid sorts when a column header is clicked.
    ''' </summary>
    Public Property AllowSorting As Boolean
    ''' <summary>
    ''' Ignored here: only the columns listed in MasterTableView.Columns render, whereas the Telerik
    ''' grid adds a column for each data field when this is true.
    ''' </summary>
    Public Property AutoGenerateColumns As Boolean
    Public Property EnableLinqExpressions As Boolean
    Public Property ShowStatusBar As Boolean
    ''' <summary>
    ''' Ignored here, while the Telerik grid shows a filter row under the headers when this is true.
    ''' </summary>
    Public Property AllowFilteringByColumn As Boolean
    Public Property AllowColumnResize As Boolean

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property MasterTableView As New GridTableView

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property GroupingSettings As New GridSettings

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property ClientSettings As New GridClientSettings

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property FilterMenu As New GridFilterMenu

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    ''' <summary>
    ''' Asks for the data again and rebuilds the rows from it.
    ''' </summary>
    Public Sub Rebind()

        RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
        Controls.Clear()

        Dim table As New Table()
        table.Width = Unit.Percentage(100)
        Controls.Add(table)

        Dim header As New TableRow()
        table.Rows.Add(header)
        For Each column As GridTemplateColumn In MasterTableView.Columns
            Dim cell As New TableHeaderCell()
            cell.Text = HttpUtility.HtmlEncode(column.HeaderText)
            cell.ApplyStyle(column.HeaderStyle)
            header.Cells.Add(cell)
        Next

        Dim items As Object = DataSource
        If TypeOf items Is ComponentModel.IListSource Then
            items = DirectCast(items, ComponentModel.IListSource).GetList()
        End If

        Dim index As Integer = 0
        If items IsNot Nothing Then
            For Each dataItem As Object In DirectCast(items, Collections.IEnumerable)
                Dim row As New GridDataItem(dataItem, index)
                table.Rows.Add(row)
                For Each column As GridTemplateColumn In MasterTableView.Columns
                    Dim cell As New TableCell()
                    cell.ApplyStyle(column.ItemStyle)
                    row.Cells.Add(cell)
                    If column.ItemTemplate IsNot Nothing Then
                        column.ItemTemplate.InstantiateIn(cell)
                    End If
                Next
                row.DataBind()
                index += 1
            Next
        End If

        bound = True

    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        If Not bound Then
            Rebind()
        End If
        MyBase.OnPreRender(e)
    End Sub

End Class

''' <summary>
''' One row of the grid. The templates in its cells read its data item through Eval.
''' </summary>
Public Class GridDataItem
    Inherits TableRow
    Implements INamingContainer, IDataItemContainer

    Private ReadOnly item As Object
    Private ReadOnly index As Integer

    Public Sub New(ByVal dataItem As Object, ByVal itemIndex As Integer)
        item = dataItem
        index = itemIndex
    End Sub

    Public ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem
        Get
            Return item
        End Get
    End Property

    Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex
        Get
            Return index
        End Get
    End Property

    Public ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
        Get
            Return index
        End Get
    End Property

End Class

<ParseChildren(True)>
Public Class GridTableView

    Public Property ClientDataKeyNames As String
    Public Property DataKeyNames As String
    Public ReadOnly Property PagerStyle As New GridSettings

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property Columns As New List(Of GridTemplateColumn)

End Class

<ParseChildren(True)>
Public Class GridTemplateColumn

    Public Property DataField As String
    Public Property UniqueName As String
    Public Property SortExpression As String
    Public Property HeaderText As String
    Public Property DataType As String
    Public Property AutoPostBackOnFilter As Boolean
    Public Property AllowFiltering As Boolean
    Public Property Reorderable As Boolean

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property HeaderStyle As New TableItemStyle

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property ItemStyle As New TableItemStyle

    <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridDataItem))>
    Public Property ItemTemplate As ITemplate

End Class

''' <summary>
''' Takes the settings elements and attributes that the markup sets; none of them changes the grid.
''' </summary>
<ParseChildren(True)>
Public Class GridSettings
    Public Property Mode As String
    Public Property CaseSensitive As Boolean
    Public Property AllowRowSelect As Boolean
    Public Property AllowResizeToFit As Boolean
    Public Property AllowColumnResize As Boolean
    Public Property AllowRowResize As Boolean
    Public Property ResizeGridOnColumnResize As Boolean
    Public Property ClipCellContentOnResize As Boolean
    Public Property EnableRealTimeResize As Boolean
    Public Property Duration As Integer
    Public Property Type As String
End Class

<ParseChildren(True)>
Public Class GridClientSettings

    Public Property AllowColumnsReorder As Boolean
    Public Property ReorderColumnsOnClient As Boolean
    Public Property ColumnsReorderMethod As String
    Public Property EnableRowHoverStyle As Boolean

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property Selecting As New GridSettings

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property Resizing As New GridSettings

End Class

<ParseChildren(True)>
Public Class GridFilterMenu

    Public Property Skin As String
    Public Property EnableTheming As Boolean

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property CollapseAnimation As New GridSettings

End Class
