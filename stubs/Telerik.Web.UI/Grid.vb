' Stand-in for Telerik UI for ASP.NET AJAX: RadGrid and its GridTableView. The grid renders a
' plain table on the server, and every action is a full postback.

Namespace Telerik.Web.UI

    ''' <summary>
    ''' The grid raises NeedDataSource and builds its items from the data on every request, in its
    ''' own OnLoad (after the page's Load), so the controls in the items exist for the postback
    ''' events that follow. Rebind builds them again. CurrentPageIndex, PageSize, AllowPaging,
    ''' the sort, the column filters and the expanded rows are kept in view state.
    ''' </summary>
    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler

        Private _loaded As Boolean

        Public Event NeedDataSource As EventHandler(Of GridNeedDataSourceEventArgs)
        Public Event ItemDataBound As EventHandler(Of GridItemEventArgs)
        Public Event ItemCommand As EventHandler(Of GridCommandEventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            MasterTableView = New GridTableView(Me)
        End Sub

        Public ReadOnly Property MasterTableView As GridTableView
        Public ReadOnly Property PagerStyle As New GridPagerStyle()
        Public ReadOnly Property GroupingSettings As New GridGroupingSettings()
        ''' <summary>
        ''' Nothing in this stub reads ClientSettings, AllowMultiRowSelection or ShowStatusBar, so
        ''' they change neither the output nor the behaviour. In Telerik, the client-side selection,
        ''' scrolling and resizing come from ClientSettings, and ShowStatusBar renders a status bar
        ''' under the grid.
        ''' </summary>
        Public ReadOnly Property ClientSettings As New GridClientSettings()
        Public ReadOnly Property FilterMenu As New GridFilterMenu()
        Public Property DataSource As Object
        ''' <summary>
        ''' An empty Skin here gives only the "RadGrid" class. In Telerik, a grid with no skin set
        ''' uses the "Default" skin and also renders the "RadGrid_Default" class.
        ''' </summary>
        Public Property Skin As String = ""
        Public Property AllowSorting As Boolean
        Public Property AllowFilteringByColumn As Boolean
        Public Property AllowMultiRowSelection As Boolean
        Public Property AutoGenerateColumns As Boolean = True
        Public Property ShowStatusBar As Boolean
        Public Property EnableLinqExpressions As Boolean = True

        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Return MasterTableView.Columns
            End Get
        End Property

        ' These three are the single source; MasterTableView's properties of the same names
        ' read and write them.
        Public Property AllowPaging As Boolean
            Get
                Return CBool(If(ViewState("AllowPaging"), False))
            End Get
            Set(value As Boolean)
                ViewState("AllowPaging") = value
            End Set
        End Property

        Public Property PageSize As Integer
            Get
                Return CInt(If(ViewState("PageSize"), 10))
            End Get
            Set(value As Integer)
                ViewState("PageSize") = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return CInt(If(ViewState("CurrentPageIndex"), 0))
            End Get
            Set(value As Integer)
                ViewState("CurrentPageIndex") = value
            End Set
        End Property

        Public ReadOnly Property SelectedItems As GridItemCollection
            Get
                Dim result As New GridItemCollection()
                For Each item As GridDataItem In MasterTableView.GetItems(GridItemType.Item, GridItemType.AlternatingItem)
                    If item.Selected Then result.Add(item)
                Next
                Return result
            End Get
        End Property

        ''' <summary>
        ''' The form field name shared by the rows' select checkboxes.
        ''' </summary>
        Friend ReadOnly Property SelectFieldName As String
            Get
                Return UniqueID & IdSeparator & "sel"
            End Get
        End Property

        ''' <summary>
        ''' Raises NeedDataSource and builds the items again.
        ''' </summary>
        Public Sub Rebind()
            ' Before the grid's own OnLoad has run, a call here does nothing, so a Rebind from the
            ' page's Init or an early Load handler is dropped. Telerik's Rebind raises
            ' NeedDataSource and binds whenever it is called.
            If _loaded Then Build(False)
        End Sub

        Protected Overrides Sub OnInit(e As EventArgs)
            Controls.Add(MasterTableView)
            MyBase.OnInit(e)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            _loaded = True
            ' This stub raises NeedDataSource and rebuilds every item on each request, first load
            ' and postback alike. Telerik raises it only when the grid needs data, such as on
            ' first load, after Rebind or on paging, sorting or filtering, and otherwise restores
            ' the items from view state.
            Build(Page.IsPostBack)
        End Sub

        Private Sub Build(readPostedForm As Boolean)
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
            MasterTableView.Build(readPostedForm)
        End Sub

        Friend Sub OnItemDataBound(item As GridItem)
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
        End Sub

        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            Dim command As GridCommandEventArgs = TryCast(args, GridCommandEventArgs)
            If command Is Nothing Then Return False
            RaiseEvent ItemCommand(Me, command)
            Return True
        End Function

        ''' <summary>
        ''' Handles the grid's own links: "Sort:field", "Page:index" and "Expand:itemIndex".
        ''' </summary>
        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            ' The grid's own sort, page and expand links come here and never raise ItemCommand, so
            ' handlers cannot see or cancel them. In Telerik, these actions raise ItemCommand with
            ' the command names Sort, Page and ExpandCollapse before the grid acts on them.
            Page.ClientScript.ValidateEvent(UniqueID, eventArgument)
            Dim separator As Integer = eventArgument.IndexOf(":"c)
            If separator < 0 Then Return
            Dim command As String = eventArgument.Substring(0, separator)
            Dim argument As String = eventArgument.Substring(separator + 1)
            Select Case command
                Case "Sort"
                    MasterTableView.CycleSort(argument)
                    Rebind()
                Case "Page"
                    CurrentPageIndex = Integer.Parse(argument, CultureInfo.InvariantCulture)
                    Rebind()
                Case "Expand"
                    MasterTableView.ToggleExpanded(Integer.Parse(argument, CultureInfo.InvariantCulture))
            End Select
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "RadGrid" & If(Skin = "", "", " RadGrid_" & Skin))
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Object() {MyBase.SaveViewState(), MasterTableView.SaveState()}
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim state As Object() = DirectCast(savedState, Object())
            MyBase.LoadViewState(state(0))
            MasterTableView.LoadState(state(1))
        End Sub

    End Class

    ''' <summary>
    ''' The grid's table: its columns, its items and the state of its sort, filters and expanded
    ''' rows. Its items are rebuilt from data on every request, so they keep no view state.
    ''' </summary>
    Public Class GridTableView
        Inherits Control
        Implements INamingContainer

        Private ReadOnly _items As New GridItemCollection()
        Private ReadOnly _dataKeyValues As New List(Of Dictionary(Of String, Object))
        Private ReadOnly _expandedKeys As New List(Of String)

        Friend Sub New(owner As RadGrid)
            OwnerGrid = owner
            ID = "ctl00"
            EnableViewState = False
        End Sub

        Friend ReadOnly Property OwnerGrid As RadGrid
        Public ReadOnly Property Columns As New GridColumnCollection()
        Public ReadOnly Property SortExpressions As New GridSortExpressionCollection()
        ''' <summary>
        ''' GroupByExpressions is only stored: no grouping is ever applied to the rows and no group
        ''' headers are rendered. Telerik groups the rendered rows by these expressions.
        ''' </summary>
        Public ReadOnly Property GroupByExpressions As New GridGroupByExpressionCollection()
        Public ReadOnly Property NestedViewSettings As New GridNestedViewSettings()
        Public Property NestedViewTemplate As ITemplate
        Public Property DataKeyNames As String() = New String() {}
        Public Property ClientDataKeyNames As String() = New String() {}
        ''' <summary>
        ''' HierarchyLoadMode is never read: every data item's nested view is built and bound on
        ''' each request, whatever this value is. Telerik uses this setting to decide when child
        ''' views are loaded and whether that happens on the server or the client.
        ''' </summary>
        Public Property HierarchyLoadMode As GridChildLoadMode = GridChildLoadMode.ServerOnDemand

        Public Property AllowPaging As Boolean
            Get
                Return OwnerGrid.AllowPaging
            End Get
            Set(value As Boolean)
                OwnerGrid.AllowPaging = value
            End Set
        End Property

        Public Property PageSize As Integer
            Get
                Return OwnerGrid.PageSize
            End Get
            Set(value As Integer)
                OwnerGrid.PageSize = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return OwnerGrid.CurrentPageIndex
            End Get
            Set(value As Integer)
                OwnerGrid.CurrentPageIndex = value
            End Set
        End Property

        ''' <summary>
        ''' The DataKeyNames values of each data item on the page, by ItemIndex. DBNull is kept.
        ''' </summary>
        Public ReadOnly Property DataKeyValues As List(Of Dictionary(Of String, Object))
            Get
                Return _dataKeyValues
            End Get
        End Property

        Public Function GetItems(ParamArray itemTypes As GridItemType()) As GridItemCollection
            Dim result As New GridItemCollection()
            For Each item As GridItem In _items
                If Array.IndexOf(itemTypes, item.ItemType) >= 0 Then result.Add(item)
            Next
            Return result
        End Function

        Private ReadOnly Property ColumnSpan As Integer
            Get
                Return Columns.Count + If(NestedViewTemplate Is Nothing, 0, 1)
            End Get
        End Property

        Friend Sub Build(readPostedForm As Boolean)
            Controls.Clear()
            _items.Clear()
            _dataKeyValues.Clear()

            Dim header As New GridHeaderItem(Me) With {.ID = "h"}
            If NestedViewTemplate IsNot Nothing Then header.AddCell("ExpandColumn", True)
            For Each column As GridColumn In Columns
                Dim cell As TableCell = header.AddCell(column.UniqueName, True)
                cell.CssClass = "rgHeader"
                cell.ApplyStyle(column.HeaderStyle)
                cell.ToolTip = column.HeaderTooltip
                If OwnerGrid.AllowSorting AndAlso column.SortExpression <> "" Then
                    cell.Controls.Add(New GridLink(OwnerGrid, "Sort:" & column.SortExpression, column.HeaderText & SortMark(column.SortExpression)))
                Else
                    cell.Text = HttpUtility.HtmlEncode(column.HeaderText)
                End If
                column.InitializeHeaderCell(cell, OwnerGrid)
            Next
            AddItem(header)

            If OwnerGrid.AllowFilteringByColumn Then BuildFilteringItem(readPostedForm)

            Dim rows As List(Of DataRowView) = SelectRows()
            Dim first As Integer = 0
            Dim count As Integer = rows.Count
            If OwnerGrid.AllowPaging Then
                Dim pageCount As Integer = Math.Max(1, CInt(Math.Ceiling(rows.Count / Math.Max(1, PageSize))))
                If CurrentPageIndex >= pageCount Then CurrentPageIndex = pageCount - 1
                If CurrentPageIndex < 0 Then CurrentPageIndex = 0
                first = CurrentPageIndex * PageSize
                count = Math.Min(PageSize, rows.Count - first)
            End If

            Dim posted As New List(Of String)
            If readPostedForm Then posted.AddRange(If(Page.Request.Form.GetValues(OwnerGrid.SelectFieldName), New String() {}))

            For i As Integer = 0 To count - 1
                BuildDataItem(i, first + i, rows(first + i), posted)
            Next

            If OwnerGrid.AllowPaging Then BuildPagerItem(rows.Count)
        End Sub

        Private Sub AddItem(item As GridItem)
            _items.Add(item)
            Controls.Add(item)
        End Sub

        Private Sub BuildDataItem(itemIndex As Integer, dataItemIndex As Integer, row As DataRowView, postedKeys As List(Of String))
            Dim keys As New Dictionary(Of String, Object)
            For Each name As String In DataKeyNames
                keys(name) = row(name)
            Next
            _dataKeyValues.Add(keys)

            Dim item As New GridDataItem(Me, itemIndex, dataItemIndex, row) With {.ID = "i" & itemIndex}
            item.Selected = postedKeys.Contains(item.Key)
            If NestedViewTemplate IsNot Nothing Then
                item.ExpandLink = New GridLink(OwnerGrid, "Expand:" & itemIndex, "+")
                item.AddCell("ExpandColumn").Controls.Add(item.ExpandLink)
            End If
            For Each column As GridColumn In Columns
                Dim cell As TableCell = item.AddCell(column.UniqueName)
                cell.ApplyStyle(column.ItemStyle)
                column.InitializeCell(cell, item)
            Next
            AddItem(item)
            item.DataBind()
            OwnerGrid.OnItemDataBound(item)

            If NestedViewTemplate Is Nothing Then Return
            Dim nested As New GridNestedViewItem(Me, item) With {.ID = "n" & itemIndex}
            Dim nestedCell As TableCell = nested.AddCell("")
            nestedCell.ColumnSpan = ColumnSpan
            NestedViewTemplate.InstantiateIn(nestedCell)
            item.NestedViewItem = nested
            AddItem(nested)
            BindNestedView(nested)
            OwnerGrid.OnItemDataBound(nested)
            item.Expanded = _expandedKeys.Contains(item.Key)
        End Sub

        ' Every nested view shares one data source, so its parameter is set for this row and the
        ' view is bound straight away.
        Private Sub BindNestedView(nested As GridNestedViewItem)
            SetDetailParameter(DirectCast(nested.DataItem, DataRowView))
            nested.DataBind()
        End Sub

        Private Sub SetDetailParameter(row As DataRowView)
            Dim source As SqlDataSource = TryCast(FindDataSource(NestedViewSettings.DataSourceID), SqlDataSource)
            If source Is Nothing Then Return
            For Each relation As GridRelationFields In NestedViewSettings.ParentTableRelation
                Dim parameter As Parameter = source.SelectParameters(relation.DetailKeyField)
                If parameter Is Nothing Then Continue For
                Dim value As Object = row(relation.MasterKeyField)
                parameter.DefaultValue = If(TypeOf value Is DBNull, Nothing, Convert.ToString(value, CultureInfo.InvariantCulture))
            Next
        End Sub

        ' Looks in each naming container from the grid outwards.
        Private Function FindDataSource(id As String) As Control
            If id = "" Then Return Nothing
            Dim container As Control = OwnerGrid.NamingContainer
            While container IsNot Nothing
                Dim found As Control = container.FindControl(id)
                If found IsNot Nothing Then Return found
                container = container.NamingContainer
            End While
            Return Nothing
        End Function

        Private Sub BuildFilteringItem(readPostedForm As Boolean)
            Dim filterItem As New GridFilteringItem(Me) With {.ID = "f"}
            AddItem(filterItem)
            If NestedViewTemplate IsNot Nothing Then filterItem.AddCell("ExpandColumn")
            Dim changed As Boolean = False
            For index As Integer = 0 To Columns.Count - 1
                Dim column As GridColumn = Columns(index)
                Dim cell As TableCell = filterItem.AddCell(column.UniqueName)
                If Not column.HasFilter Then Continue For

                Dim box As New GridFilterTextBox() With {.ID = "FT" & index, .AutoPostBack = column.AutoPostBackOnFilter}
                If Not column.FilterControlWidth.IsEmpty Then box.Width = column.FilterControlWidth
                Dim functions As New DropDownList() With {.ID = "FF" & index, .AutoPostBack = True}
                For Each menuItem As RadMenuItem In OwnerGrid.FilterMenu.Items
                    functions.Items.Add(menuItem.Text)
                Next
                cell.Controls.Add(box)
                cell.Controls.Add(functions)

                ' The posted filter boxes are read here, before the rows are chosen.
                If readPostedForm Then
                    Dim postedValue As String = Page.Request.Form(box.UniqueID)
                    If postedValue IsNot Nothing AndAlso postedValue <> column.CurrentFilterValue Then
                        column.CurrentFilterValue = postedValue
                        changed = True
                    End If
                    Dim postedFunction As GridKnownFunction
                    If [Enum].TryParse(Page.Request.Form(functions.UniqueID), postedFunction) AndAlso postedFunction <> column.CurrentFilterFunction Then
                        column.CurrentFilterFunction = postedFunction
                        changed = True
                    End If
                End If
                box.Text = column.CurrentFilterValue
                Dim selected As ListItem = functions.Items.FindByText(column.CurrentFilterFunction.ToString())
                If selected IsNot Nothing Then selected.Selected = True
            Next
            If changed Then CurrentPageIndex = 0
        End Sub

        Private Sub BuildPagerItem(rowCount As Integer)
            Dim pager As New GridPagerItem(Me) With {.ID = "p"}
            Dim cell As TableCell = pager.AddCell("")
            cell.ColumnSpan = ColumnSpan
            Dim pageCount As Integer = Math.Max(1, CInt(Math.Ceiling(rowCount / Math.Max(1, PageSize))))
            Dim current As Integer = CurrentPageIndex
            Dim firstShown As Integer = (current \ 10) * 10
            Dim lastShown As Integer = Math.Min(pageCount - 1, firstShown + 9)
            AddPagerLink(cell, 0, "First", current > 0)
            AddPagerLink(cell, current - 1, "Previous", current > 0)
            If firstShown > 0 Then AddPagerLink(cell, firstShown - 1, "...", True)
            For pageIndex As Integer = firstShown To lastShown
                AddPagerLink(cell, pageIndex, CStr(pageIndex + 1), pageIndex <> current, "rgCurrentPage")
            Next
            If lastShown < pageCount - 1 Then AddPagerLink(cell, lastShown + 1, "...", True)
            AddPagerLink(cell, current + 1, "Next", current < pageCount - 1)
            AddPagerLink(cell, pageCount - 1, "Last", current < pageCount - 1)
            cell.Controls.Add(New LiteralControl(
                " <span class=""rgInfoPart"">Page " & (current + 1) & " of " & pageCount & ", " & rowCount & " items</span>"))
            AddItem(pager)
        End Sub

        Private Sub AddPagerLink(cell As TableCell, pageIndex As Integer, text As String, enabled As Boolean, Optional inertClass As String = "rgDisabled")
            If enabled Then
                cell.Controls.Add(New GridLink(OwnerGrid, "Page:" & pageIndex, text))
            Else
                cell.Controls.Add(New LiteralControl("<span class=""" & inertClass & """>" & HttpUtility.HtmlEncode(text) & "</span>"))
            End If
            cell.Controls.Add(New LiteralControl(" "))
        End Sub

        ' The data rows that pass the column filters, in sort order.
        Private Function SelectRows() As List(Of DataRowView)
            Dim rows As New List(Of DataRowView)
            ' Only a DataTable or a DataView gives rows here; any other DataSource, such as a list
            ' of objects or an IEnumerable, leaves the grid empty. Telerik's RadGrid binds to any
            ' IEnumerable or IListSource.
            Dim table As DataTable = TryCast(OwnerGrid.DataSource, DataTable)
            If table Is Nothing AndAlso TypeOf OwnerGrid.DataSource Is DataView Then table = DirectCast(OwnerGrid.DataSource, DataView).ToTable()
            If table Is Nothing Then Return rows

            Dim view As New DataView(table)
            Dim sort As New List(Of String)
            For Each expression As GridSortExpression In SortExpressions
                If expression.SortOrder <> GridSortOrder.None Then
                    sort.Add("[" & expression.FieldName & "]" & If(expression.SortOrder = GridSortOrder.Descending, " DESC", " ASC"))
                End If
            Next
            view.Sort = String.Join(", ", sort)

            For Each row As DataRowView In view
                Dim keep As Boolean = True
                For Each column As GridColumn In Columns
                    If column.HasFilter AndAlso Not GridFilter.Matches(column, row(column.DataField), OwnerGrid.GroupingSettings.CaseSensitive) Then
                        keep = False
                        Exit For
                    End If
                Next
                If keep Then rows.Add(row)
            Next
            Return rows
        End Function

        Private Function SortMark(fieldName As String) As String
            For Each expression As GridSortExpression In SortExpressions
                If expression.FieldName = fieldName Then
                    If expression.SortOrder = GridSortOrder.Ascending Then Return " ▲"
                    If expression.SortOrder = GridSortOrder.Descending Then Return " ▼"
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Ascending, then descending, then unsorted. Sorting by one column replaces the others.
        ''' </summary>
        Friend Sub CycleSort(fieldName As String)
            Dim order As GridSortOrder = GridSortOrder.None
            For Each expression As GridSortExpression In SortExpressions
                If expression.FieldName = fieldName Then order = expression.SortOrder
            Next
            SortExpressions.Clear()
            Select Case order
                Case GridSortOrder.None
                    SortExpressions.Add(New GridSortExpression() With {.FieldName = fieldName, .SortOrder = GridSortOrder.Ascending})
                Case GridSortOrder.Ascending
                    SortExpressions.Add(New GridSortExpression() With {.FieldName = fieldName, .SortOrder = GridSortOrder.Descending})
            End Select
        End Sub

        Friend Sub ToggleExpanded(itemIndex As Integer)
            For Each item As GridDataItem In GetItems(GridItemType.Item, GridItemType.AlternatingItem)
                If item.ItemIndex <> itemIndex OrElse item.NestedViewItem Is Nothing Then Continue For
                item.Expanded = Not item.Expanded
                _expandedKeys.Remove(item.Key)
                If item.Expanded Then _expandedKeys.Add(item.Key)
            Next
        End Sub

        Friend Function SaveState() As Object
            Dim filters As New List(Of String)
            For Each column As GridColumn In Columns
                filters.Add(column.CurrentFilterFunction.ToString())
                filters.Add(column.CurrentFilterValue)
            Next
            Dim sort As New List(Of String)
            For Each expression As GridSortExpression In SortExpressions
                sort.Add(expression.SortOrder.ToString())
                sort.Add(expression.FieldName)
            Next
            Return New Object() {filters.ToArray(), sort.ToArray(), _expandedKeys.ToArray()}
        End Function

        Friend Sub LoadState(savedState As Object)
            Dim state As Object() = DirectCast(savedState, Object())
            Dim filters As String() = DirectCast(state(0), String())
            For index As Integer = 0 To Math.Min(Columns.Count, filters.Length \ 2) - 1
                Columns(index).CurrentFilterFunction = DirectCast([Enum].Parse(GetType(GridKnownFunction), filters(2 * index)), GridKnownFunction)
                Columns(index).CurrentFilterValue = filters(2 * index + 1)
            Next
            Dim sort As String() = DirectCast(state(1), String())
            SortExpressions.Clear()
            For index As Integer = 0 To sort.Length \ 2 - 1
                SortExpressions.Add(New GridSortExpression() With {
                    .SortOrder = DirectCast([Enum].Parse(GetType(GridSortOrder), sort(2 * index)), GridSortOrder),
                    .FieldName = sort(2 * index + 1)})
            Next
            _expandedKeys.Clear()
            _expandedKeys.AddRange(DirectCast(state(2), String()))
        End Sub

        ' The header and filter rows go in thead, the data and expanded nested rows in tbody, and
        ' the pager in tfoot.
        Protected Overrides Sub Render(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "rgMasterTable")
            writer.RenderBeginTag(HtmlTextWriterTag.Table)
            writer.RenderBeginTag(HtmlTextWriterTag.Thead)
            RenderItems(writer, GridItemType.Header, GridItemType.FilteringItem)
            writer.RenderEndTag()
            writer.RenderBeginTag(HtmlTextWriterTag.Tbody)
            If GetItems(GridItemType.Item, GridItemType.AlternatingItem).Count = 0 Then
                writer.Write("<tr class=""rgNoRecords""><td colspan=""" & ColumnSpan & """>No records to display.</td></tr>")
            End If
            RenderItems(writer, GridItemType.Item, GridItemType.AlternatingItem, GridItemType.NestedView)
            writer.RenderEndTag()
            If GetItems(GridItemType.Pager).Count > 0 Then
                writer.RenderBeginTag(HtmlTextWriterTag.Tfoot)
                RenderItems(writer, GridItemType.Pager)
                writer.RenderEndTag()
            End If
            writer.RenderEndTag()
        End Sub

        Private Sub RenderItems(writer As HtmlTextWriter, ParamArray itemTypes As GridItemType())
            For Each item As GridItem In GetItems(itemTypes)
                ' A data-bound control in a nested view may bind again by itself (Mono's Repeater
                ' does, in PreRender and whenever its data source's parameters change), and then
                ' it reads the parameter of whichever row was set last. So an expanded view is
                ' bound with its own row once more just before it is written.
                If item.ItemType = GridItemType.NestedView AndAlso item.Visible Then BindNestedView(DirectCast(item, GridNestedViewItem))
                item.RenderControl(writer)
            Next
        End Sub

    End Class

    ''' <summary>
    ''' The column filters. Text functions match the column's formatted value; the comparisons
    ''' compare dates or numbers when both sides are such, and text otherwise.
    ''' </summary>
    Friend NotInheritable Class GridFilter

        Private Sub New()
        End Sub

        Public Shared Function Matches(column As GridColumn, value As Object, caseSensitive As Boolean) As Boolean
            Dim filter As String = column.CurrentFilterValue
            Dim text As String = column.FormatValue(value)
            Dim comparison As StringComparison = If(caseSensitive, StringComparison.CurrentCulture, StringComparison.CurrentCultureIgnoreCase)
            Select Case column.CurrentFilterFunction
                Case GridKnownFunction.IsEmpty
                    Return text = ""
                Case GridKnownFunction.NotIsEmpty
                    Return text <> ""
                Case GridKnownFunction.IsNull
                    Return value Is Nothing OrElse TypeOf value Is DBNull
                Case GridKnownFunction.NotIsNull
                    Return Not (value Is Nothing OrElse TypeOf value Is DBNull)
            End Select
            If filter = "" Then Return True
            Select Case column.CurrentFilterFunction
                Case GridKnownFunction.Contains
                    Return text.IndexOf(filter, comparison) >= 0
                Case GridKnownFunction.DoesNotContain
                    Return text.IndexOf(filter, comparison) < 0
                Case GridKnownFunction.StartsWith
                    Return text.StartsWith(filter, comparison)
                Case GridKnownFunction.EndsWith
                    Return text.EndsWith(filter, comparison)
                Case GridKnownFunction.EqualTo
                    Return Compare(value, text, filter, comparison) = 0
                Case GridKnownFunction.NotEqualTo
                    Return Compare(value, text, filter, comparison) <> 0
                Case GridKnownFunction.GreaterThan
                    Return Compare(value, text, filter, comparison) > 0
                Case GridKnownFunction.LessThan
                    Return Compare(value, text, filter, comparison) < 0
                Case GridKnownFunction.GreaterThanOrEqualTo
                    Return Compare(value, text, filter, comparison) >= 0
                Case GridKnownFunction.LessThanOrEqualTo
                    Return Compare(value, text, filter, comparison) <= 0
                Case GridKnownFunction.Between, GridKnownFunction.NotBetween
                    ' The two bounds are separated by a space.
                    Dim bounds As String() = filter.Split(New Char() {" "c}, 2)
                    Dim upper As String = If(bounds.Length > 1, bounds(1), bounds(0))
                    Dim inside As Boolean = Compare(value, text, bounds(0), comparison) >= 0 AndAlso Compare(value, text, upper, comparison) <= 0
                    Return inside = (column.CurrentFilterFunction = GridKnownFunction.Between)
            End Select
            Return True
        End Function

        Private Shared Function Compare(value As Object, text As String, filter As String, comparison As StringComparison) As Integer
            Dim filterDate As DateTime
            If TypeOf value Is DateTime AndAlso DateTime.TryParse(filter, filterDate) Then
                Return DirectCast(value, DateTime).CompareTo(filterDate)
            End If
            Dim number, filterNumber As Double
            If Not TypeOf value Is DBNull AndAlso Not TypeOf value Is String AndAlso Not TypeOf value Is Boolean AndAlso
                    Double.TryParse(text, number) AndAlso Double.TryParse(filter, filterNumber) Then
                Return number.CompareTo(filterNumber)
            End If
            Return String.Compare(text, filter, comparison)
        End Function

    End Class

End Namespace
