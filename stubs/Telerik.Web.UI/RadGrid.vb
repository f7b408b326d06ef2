' Stand-in for Telerik UI for ASP.NET AJAX (no registry serves it): RadGrid asks for its data source and binds
' its rows when first shown and on Rebind, keeps them in view state across postbacks, and renders them as a plain table.
Imports System.ComponentModel

Namespace Telerik.Web.UI

    Public Enum GridKnownFunction
        NoFilter
        Contains
        DoesNotContain
        StartsWith
        EndsWith
        EqualTo
        NotEqualTo
        GreaterThan
        LessThan
        GreaterThanOrEqualTo
        LessThanOrEqualTo
        Between
        NotBetween
        IsEmpty
        NotIsEmpty
        IsNull
        NotIsNull
        Custom
    End Enum

    Public Enum GridPagerMode
        NextPrev
        NumericPages
        NextPrevAndNumeric
    End Enum

    Public MustInherit Class GridColumn
        Public Property UniqueName As String
        Public Property HeaderText As String
        Public Property DataField As String
        Public Property SortExpression As String
        Public Property DataType As Type
        Public Property Visible As Boolean = True
        Public Property AllowFiltering As Boolean = True
        Public Property AutoPostBackOnFilter As Boolean
        Public Property Reorderable As Boolean = True
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle

        Friend MustOverride Sub InitializeCell(cell As TableCell, dataItem As Object)
    End Class

    Public Class GridTemplateColumn
        Inherits GridColumn

        Public Property ItemTemplate As ITemplate

        Friend Overrides Sub InitializeCell(cell As TableCell, dataItem As Object)
            ItemTemplate.InstantiateIn(cell)
        End Sub
    End Class

    Public Class GridBoundColumn
        Inherits GridColumn

        Public Property DataFormatString As String = "{0}"
        Public Property FilterControlWidth As Unit
        Public Property CurrentFilterFunction As GridKnownFunction

        Friend Overrides Sub InitializeCell(cell As TableCell, dataItem As Object)
            Dim value As Object = If(dataItem Is Nothing, DBNull.Value, DataBinder.Eval(dataItem, DataField))
            If Not IsDBNull(value) Then cell.Text = HttpUtility.HtmlEncode(String.Format(DataFormatString, value))
        End Sub
    End Class

    Public Class GridDateTimeColumn
        Inherits GridBoundColumn
    End Class

    Public Class GridColumnCollection
        Inherits List(Of GridColumn)

        Public Function FindByUniqueName(uniqueName As String) As GridColumn
            Return Find(Function(column) column.UniqueName = uniqueName)
        End Function
    End Class

    Public Class GridTableView
        Public Property DataKeyNames As String()
        Public Property ClientDataKeyNames As String()
        Public ReadOnly Property Columns As New GridColumnCollection
        Public ReadOnly Property SortExpressions As New List(Of String)
        Public ReadOnly Property GroupByExpressions As New List(Of String)
    End Class

    ''' <summary>A row of the grid: the naming and binding container of its cells' controls.</summary>
    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer

        Public Sub New(dataItem As Object, itemIndex As Integer)
            Me.DataItem = dataItem
            Me.ItemIndex = itemIndex
        End Sub

        Public ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem
        Public ReadOnly Property ItemIndex As Integer

        Private ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex
            Get
                Return ItemIndex
            End Get
        End Property

        Private ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
            Get
                Return ItemIndex
            End Get
        End Property
    End Class

    Public Class GridDataItem
        Inherits GridItem

        Public Sub New(dataItem As Object, itemIndex As Integer)
            MyBase.New(dataItem, itemIndex)
        End Sub
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs

        Public Sub New(item As GridItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As GridItem
    End Class

    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode
    End Class

    Public Class GridGroupingSettings
        Public Property CaseSensitive As Boolean = True
    End Class

    Public Class GridSelecting
        Public Property AllowRowSelect As Boolean
    End Class

    Public Class GridResizing
        Public Property AllowResizeToFit As Boolean
        Public Property AllowColumnResize As Boolean
        Public Property AllowRowResize As Boolean
        Public Property ResizeGridOnColumnResize As Boolean
        Public Property ClipCellContentOnResize As Boolean = True
        Public Property EnableRealTimeResize As Boolean
    End Class

    Public Class GridClientSettings
        Public Property AllowColumnsReorder As Boolean
        Public Property EnableRowHoverStyle As Boolean
        Public ReadOnly Property Selecting As New GridSelecting
        Public ReadOnly Property Resizing As New GridResizing
    End Class

    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer

        Public Sub New()
            For Each filterFunction As GridKnownFunction In [Enum].GetValues(GetType(GridKnownFunction))
                FilterMenu.Items.Add(New RadMenuItem With {.Text = filterFunction.ToString()})
            Next
        End Sub

        Public Property Skin As String
        ''' <summary>
        ''' AllowPaging and PageSize are only stored: every bound row renders at once, whereas
        ''' Telerik's RadGrid shows PageSize rows per page when paging is allowed.
        ''' </summary>
        Public Property AllowPaging As Boolean
        ''' <summary>
        ''' AllowSorting, the columns' filter settings and SortExpressions are only stored: rows
        ''' keep the data source's order and no sort or filter controls render, unlike Telerik's
        ''' RadGrid.
        ''' </summary>
        Public Property AllowSorting As Boolean
        ''' <summary>
        ''' No column is ever generated from the data here, whatever AutoGenerateColumns holds;
        ''' Telerik's RadGrid adds a column for each data field when it is True.
        ''' </summary>
        Public Property AutoGenerateColumns As Boolean = True
        Public Property ShowStatusBar As Boolean
        Public Property EnableLinqExpressions As Boolean = True
        Public Property PageSize As Integer = 10
        Public Property DataSource As Object
        Public ReadOnly Property PagerStyle As New GridPagerStyle
        Public ReadOnly Property MasterTableView As New GridTableView
        Public ReadOnly Property GroupingSettings As New GridGroupingSettings
        Public ReadOnly Property ClientSettings As New GridClientSettings
        Public ReadOnly Property FilterMenu As New RadMenu

        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Return MasterTableView.Columns
            End Get
        End Property

        Public Event NeedDataSource As EventHandler(Of GridNeedDataSourceEventArgs)
        Public Event ItemDataBound As EventHandler(Of GridItemEventArgs)

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If Not Page.IsPostBack Then Rebind()
        End Sub

        ' On a postback the rows come back from view state, as they were rendered, before postback events are raised.
        Protected Overrides Sub LoadViewState(savedState As Object)
            MyBase.LoadViewState(savedState)
            For index As Integer = 0 To CInt(If(ViewState("RowCount"), 0)) - 1
                AddRow(Nothing, index)
            Next
        End Sub

        ''' <summary>Asks for the data source again and binds a row to each of its items.</summary>
        Public Sub Rebind()
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
            Controls.Clear()
            Dim source As Object = DataSource
            If TypeOf source Is IListSource Then source = DirectCast(source, IListSource).GetList()
            Dim index As Integer = 0
            For Each dataItem As Object In If(DirectCast(source, IEnumerable), New Object() {})
                Dim item As GridDataItem = AddRow(dataItem, index)
                item.DataBind()
                RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
                index += 1
            Next
            ViewState("RowCount") = index
        End Sub

        Private Function AddRow(dataItem As Object, index As Integer) As GridDataItem
            Dim item As New GridDataItem(dataItem, index)
            item.ID = "Row" & index
            Controls.Add(item)
            For Each column As GridColumn In Columns
                If column.Visible Then
                    Dim cell As New TableCell()
                    item.Cells.Add(cell)
                    column.InitializeCell(cell, dataItem)
                End If
            Next
            Return item
        End Function

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Table
            End Get
        End Property

        ''' <summary>
        ''' Only the header texts and the rows' cells render; the columns' HeaderStyle and
        ''' ItemStyle, the Skin and any pager are not output, unlike Telerik's RadGrid.
        ''' </summary>
        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            For Each column As GridColumn In Columns
                If column.Visible Then
                    writer.RenderBeginTag(HtmlTextWriterTag.Th)
                    writer.WriteEncodedText(column.HeaderText)
                    writer.RenderEndTag()
                End If
            Next
            writer.RenderEndTag()
            RenderChildren(writer)
        End Sub

    End Class

End Namespace
