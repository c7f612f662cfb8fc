' Stand-in for Telerik UI for ASP.NET AJAX: the grid's columns and the filter functions.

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
    End Enum

    ''' <summary>
    ''' A grid column. The grid keeps CurrentFilterValue and CurrentFilterFunction in its view
    ''' state.
    ''' </summary>
    Public MustInherit Class GridColumn

        Public Property UniqueName As String = ""
        Public Property DataField As String = ""
        Public Property DataType As Type = GetType(String)
        Public Property HeaderText As String = ""
        Public Property HeaderTooltip As String = ""
        Public Property SortExpression As String = ""
        Public ReadOnly Property HeaderStyle As New TableItemStyle()
        Public ReadOnly Property ItemStyle As New TableItemStyle()
        Public Property AllowFiltering As Boolean = True
        Public Property AutoPostBackOnFilter As Boolean
        Public Property FilterControlWidth As Unit = Unit.Empty
        Public Property CurrentFilterFunction As GridKnownFunction = GridKnownFunction.NoFilter
        Public Property CurrentFilterValue As String = ""

        ''' <summary>
        ''' Whether the filter row has a filter box for this column.
        ''' </summary>
        Friend Overridable ReadOnly Property HasFilter As Boolean
            Get
                Return AllowFiltering AndAlso DataField <> ""
            End Get
        End Property

        ''' <summary>
        ''' The field's value as text, which is also what the column's filter matches.
        ''' </summary>
        Friend Overridable Function FormatValue(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' Fills the item's cell for this column before the item is bound.
        ''' </summary>
        Friend MustOverride Sub InitializeCell(cell As TableCell, item As GridDataItem)

        Friend Overridable Sub InitializeHeaderCell(cell As TableCell, grid As RadGrid)
        End Sub

    End Class

    Public Class GridColumnCollection
        Inherits Collection(Of GridColumn)

        Public Function FindByUniqueName(uniqueName As String) As GridColumn
            For Each column As GridColumn In Me
                If column.UniqueName = uniqueName Then Return column
            Next
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Instantiates its ItemTemplate in each item's cell. The template binds with the item.
    ''' </summary>
    Public Class GridTemplateColumn
        Inherits GridColumn

        Public Property ItemTemplate As ITemplate

        Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem)
            If ItemTemplate IsNot Nothing Then ItemTemplate.InstantiateIn(cell)
        End Sub

    End Class

    ''' <summary>
    ''' Writes the field through DataFormatString, HTML-encoded, and empty for DBNull.
    ''' </summary>
    Public Class GridBoundColumn
        Inherits GridColumn

        Public Property DataFormatString As String = ""

        Friend Overrides Function FormatValue(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If DataFormatString = "" Then Return MyBase.FormatValue(value)
            Return String.Format(CultureInfo.CurrentCulture, DataFormatString, value)
        End Function

        Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem)
            cell.Text = HttpUtility.HtmlEncode(FormatValue(DataBinder.Eval(item.DataItem, DataField)))
        End Sub

    End Class

    Public Class GridDateTimeColumn
        Inherits GridBoundColumn
    End Class

    ''' <summary>
    ''' A checkbox per row, posted as the grid's UniqueID & "$sel" with the row key as its value.
    ''' The header checkbox checks or clears them all on the client.
    ''' </summary>
    Public Class GridClientSelectColumn
        Inherits GridColumn

        Friend Overrides ReadOnly Property HasFilter As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem)
            cell.Controls.Add(New GridSelectCheckBox(item))
        End Sub

        Friend Overrides Sub InitializeHeaderCell(cell As TableCell, grid As RadGrid)
            Dim name As String = HttpUtility.JavaScriptStringEncode(grid.SelectFieldName)
            cell.Controls.Add(New LiteralControl(
                "<input type=""checkbox"" title=""Select all"" onclick=""" & HttpUtility.HtmlAttributeEncode(
                "var boxes = this.form.querySelectorAll('input[name=""" & name & """]'); " &
                "for (var i = 0; i < boxes.length; i++) boxes[i].checked = this.checked;") & """ />"))
        End Sub

    End Class

End Namespace
