' Stand-in for Telerik UI for ASP.NET AJAX: the grid's settings objects, enums and small
' collections. Most of these are plain properties that change nothing.

Namespace Telerik.Web.UI

    Public Enum GridPagerMode
        NextPrevAndNumeric
        Advanced
    End Enum

    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode = GridPagerMode.NextPrevAndNumeric
    End Class

    ''' <summary>
    ''' CaseSensitive decides whether column filters match case.
    ''' </summary>
    Public Class GridGroupingSettings
        Public Property CaseSensitive As Boolean = True
    End Class

    Public Class GridClientSettings

        Public Enum GridColumnsReorderMethod
            Swap
            Reorder
        End Enum

        Public Property AllowColumnsReorder As Boolean
        Public Property ReorderColumnsOnClient As Boolean
        Public Property ColumnsReorderMethod As GridColumnsReorderMethod = GridColumnsReorderMethod.Swap
        Public Property EnableRowHoverStyle As Boolean
        Public ReadOnly Property Selecting As New GridSelecting()
        Public ReadOnly Property Resizing As New GridResizing()
    End Class

    Public Class GridSelecting
        Public Property AllowRowSelect As Boolean
        Public Property UseClientSelectColumnOnly As Boolean
    End Class

    Public Class GridResizing
        Public Property AllowResizeToFit As Boolean
        Public Property AllowColumnResize As Boolean
        Public Property AllowRowResize As Boolean
        Public Property ResizeGridOnColumnResize As Boolean
        Public Property ClipCellContentOnResize As Boolean = True
        Public Property EnableRealTimeResize As Boolean
    End Class

    ''' <summary>
    ''' Its Items are the filter functions offered beside each filter box, one item per
    ''' GridKnownFunction name.
    ''' </summary>
    Public Class GridFilterMenu

        Public Sub New()
            For Each name As String In [Enum].GetNames(GetType(GridKnownFunction))
                Items.Add(New RadMenuItem(name))
            Next
        End Sub

        Public ReadOnly Property Items As New RadMenuItemCollection()
        Public Property Skin As String = ""
        Public Property EnableTheming As Boolean = True
        Public ReadOnly Property CollapseAnimation As New AnimationSettings()
    End Class

    Public Enum GridChildLoadMode
        ServerOnDemand
        ServerBind
    End Enum

    ''' <summary>
    ''' DataSourceID names the data source control whose select parameter DetailKeyField is set
    ''' to the parent row's MasterKeyField value before each nested view binds.
    ''' </summary>
    Public Class GridNestedViewSettings
        Public Property DataSourceID As String = ""
        Public ReadOnly Property ParentTableRelation As New GridTableViewRelation()
    End Class

    Public Class GridTableViewRelation
        Inherits Collection(Of GridRelationFields)
    End Class

    Public Class GridRelationFields
        Public Property DetailKeyField As String = ""
        Public Property MasterKeyField As String = ""
    End Class

    Public Enum GridSortOrder
        None
        Ascending
        Descending
    End Enum

    Public Class GridSortExpression
        Public Property FieldName As String = ""
        Public Property SortOrder As GridSortOrder = GridSortOrder.Ascending
    End Class

    Public Class GridSortExpressionCollection
        Inherits Collection(Of GridSortExpression)
    End Class

    ''' <summary>
    ''' Grouping is never turned on, so this is only a list that can be cleared.
    ''' </summary>
    Public Class GridGroupByExpressionCollection
        Inherits Collection(Of Object)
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

    ''' <summary>
    ''' A command that bubbled up from a control in a grid item.
    ''' </summary>
    Public Class GridCommandEventArgs
        Inherits CommandEventArgs

        Public Sub New(item As GridItem, commandSource As Object, originalArgs As CommandEventArgs)
            MyBase.New(originalArgs)
            Me.Item = item
            Me.CommandSource = commandSource
        End Sub

        Public ReadOnly Property Item As GridItem
        Public ReadOnly Property CommandSource As Object
    End Class

End Namespace
