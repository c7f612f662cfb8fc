' Stand-in for Telerik UI for ASP.NET AJAX: the grid's rows (items) and the small controls that
' the grid puts in their cells.

Namespace Telerik.Web.UI

    Public Enum GridItemType
        Header
        FilteringItem
        Item
        AlternatingItem
        NestedView
        Pager
    End Enum

    Public Class GridItemCollection
        Inherits List(Of GridItem)
    End Class

    ''' <summary>
    ''' A table row of the grid and the naming container of the controls in its cells. A cell is
    ''' found by its column's UniqueName.
    ''' </summary>
    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer

        Private ReadOnly _cells As New Dictionary(Of String, TableCell)

        Friend Sub New(ownerTableView As GridTableView, itemType As GridItemType, itemIndex As Integer)
            Me.OwnerTableView = ownerTableView
            Me.ItemType = itemType
            Me.ItemIndex = itemIndex
        End Sub

        Public ReadOnly Property OwnerTableView As GridTableView
        Public ReadOnly Property ItemType As GridItemType
        Public ReadOnly Property ItemIndex As Integer
        Public Overridable ReadOnly Property DataItem As Object

        Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
            Get
                Dim cell As TableCell = Nothing
                _cells.TryGetValue(columnUniqueName, cell)
                Return cell
            End Get
        End Property

        Friend Function AddCell(uniqueName As String, Optional header As Boolean = False) As TableCell
            Dim cell As TableCell = If(header, New TableHeaderCell(), New TableCell())
            Cells.Add(cell)
            If uniqueName <> "" Then _cells(uniqueName) = cell
            Return cell
        End Function

        ' A command from a control in a cell continues up to the grid as an item command.
        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            Dim command As CommandEventArgs = TryCast(args, CommandEventArgs)
            If command Is Nothing OrElse TypeOf args Is GridCommandEventArgs Then Return False
            RaiseBubbleEvent(Me, New GridCommandEventArgs(Me, source, command))
            Return True
        End Function

    End Class

    Public Class GridHeaderItem
        Inherits GridItem

        Friend Sub New(ownerTableView As GridTableView)
            MyBase.New(ownerTableView, GridItemType.Header, -1)
            CssClass = "rgHeaderRow"
        End Sub
    End Class

    ''' <summary>
    ''' The filter row. Each filterable column's cell holds a TextBox first and then a select of
    ''' filter functions.
    ''' </summary>
    Public Class GridFilteringItem
        Inherits GridItem

        Friend Sub New(ownerTableView As GridTableView)
            MyBase.New(ownerTableView, GridItemType.FilteringItem, -1)
            CssClass = "rgFilterRow"
        End Sub
    End Class

    Public Class GridPagerItem
        Inherits GridItem

        Friend Sub New(ownerTableView As GridTableView)
            MyBase.New(ownerTableView, GridItemType.Pager, -1)
            CssClass = "rgPager"
        End Sub
    End Class

    ''' <summary>
    ''' A data row. DataItem is its DataRowView, and it is the binding container of its cells'
    ''' template controls.
    ''' </summary>
    Public Class GridDataItem
        Inherits GridItem
        Implements IDataItemContainer

        Private ReadOnly _dataItem As Object
        Private ReadOnly _dataItemIndex As Integer

        Friend Sub New(ownerTableView As GridTableView, itemIndex As Integer, dataItemIndex As Integer, dataItem As Object)
            MyBase.New(ownerTableView, If(itemIndex Mod 2 = 0, GridItemType.Item, GridItemType.AlternatingItem), itemIndex)
            _dataItem = dataItem
            _dataItemIndex = dataItemIndex
        End Sub

        Public Overrides ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem
            Get
                Return _dataItem
            End Get
        End Property

        Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex
            Get
                Return _dataItemIndex
            End Get
        End Property

        Public ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
            Get
                Return ItemIndex
            End Get
        End Property

        Friend Property Selected As Boolean

        Friend Property NestedViewItem As GridNestedViewItem
        Friend Property ExpandLink As GridLink

        ''' <summary>
        ''' The row's first DataKeyNames value as text, or its index when there are no keys.
        ''' Selection and expansion are remembered by it.
        ''' </summary>
        Friend ReadOnly Property Key As String
            Get
                If OwnerTableView.DataKeyNames.Length = 0 Then Return CStr(ItemIndex)
                Return Convert.ToString(GetDataKeyValue(OwnerTableView.DataKeyNames(0)), CultureInfo.InvariantCulture)
            End Get
        End Property

        Public Function GetDataKeyValue(keyName As String) As Object
            Return OwnerTableView.DataKeyValues(ItemIndex)(keyName)
        End Function

        Friend Property Expanded As Boolean
            Get
                Return NestedViewItem IsNot Nothing AndAlso NestedViewItem.Visible
            End Get
            Set(value As Boolean)
                If NestedViewItem Is Nothing Then Return
                NestedViewItem.Visible = value
                ExpandLink.Text = If(value, "-", "+")
                ExpandLink.ToolTip = If(value, "Collapse", "Expand")
            End Set
        End Property

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            CssClass = If(ItemType = GridItemType.Item, "rgRow", "rgAltRow") & If(Selected, " rgSelectedRow", "")
            MyBase.Render(writer)
        End Sub

    End Class

    ''' <summary>
    ''' The row under a data item that holds the NestedViewTemplate. It binds with its parent's
    ''' data item, and renders only while the parent is expanded.
    ''' </summary>
    Public Class GridNestedViewItem
        Inherits GridItem
        Implements IDataItemContainer

        Friend Sub New(ownerTableView As GridTableView, parentItem As GridDataItem)
            MyBase.New(ownerTableView, GridItemType.NestedView, parentItem.ItemIndex)
            Me.ParentItem = parentItem
            CssClass = "rgNestedView"
        End Sub

        Public ReadOnly Property ParentItem As GridDataItem

        Public Overrides ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem
            Get
                Return ParentItem.DataItem
            End Get
        End Property

        Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex
            Get
                Return ParentItem.DataItemIndex
            End Get
        End Property

        Public ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
            Get
                Return ParentItem.DisplayIndex
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A link that posts back to a target control with an argument registered for event
    ''' validation.
    ''' </summary>
    Friend Class GridLink
        Inherits WebControl

        Private ReadOnly _target As Control
        Private ReadOnly _argument As String

        Public Sub New(target As Control, argument As String, text As String)
            MyBase.New(HtmlTextWriterTag.A)
            _target = target
            _argument = argument
            Me.Text = text
        End Sub

        Public Property Text As String

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(_target, _argument, True))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.WriteEncodedText(Text)
        End Sub

    End Class

    ''' <summary>
    ''' A row's select checkbox, checked when the row is selected.
    ''' </summary>
    Friend Class GridSelectCheckBox
        Inherits Control

        Private ReadOnly _item As GridDataItem

        Public Sub New(item As GridDataItem)
            _item = item
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, _item.OwnerTableView.OwnerGrid.SelectFieldName)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, _item.Key)
            If _item.Selected Then writer.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
        End Sub

    End Class

    ''' <summary>
    ''' A column's filter box. Focus registers its own script, because Mono writes the page's focus
    ''' script before the grid's PreRender, where the page asks for the focus.
    ''' </summary>
    Friend Class GridFilterTextBox
        Inherits TextBox

        Public Overrides Sub Focus()
            ScriptManager.RegisterStartupScript(Me, GetType(GridFilterTextBox), "Focus", "document.getElementById('" & ClientID & "').focus();", True)
        End Sub

    End Class

End Namespace
