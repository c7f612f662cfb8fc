' Stand-in for Telerik UI for ASP.NET AJAX: RadComboBox and its items, rendered as a plain select.

Namespace Telerik.Web.UI

    ''' <summary>
    ''' A select named by the UniqueID. A posted value that differs from SelectedValue becomes
    ''' the new SelectedValue and raises SelectedIndexChanged.
    ''' </summary>
    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Private _oldValue As String

        Public Event SelectedIndexChanged As EventHandler(Of RadComboBoxSelectedIndexChangedEventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
        End Sub

        Public ReadOnly Property Items As New RadComboBoxItemCollection()
        ''' <summary>
        ''' Skin, like each item's ImageUrl, is kept but never rendered in this stub, whereas
        ''' Telerik's RadComboBox applies the skin and shows item images.
        ''' </summary>
        Public Property Skin As String = ""
        Public Property AutoPostBack As Boolean
        ''' <summary>
        ''' Stored only: no client handler is rendered, so unlike Telerik's control, the named
        ''' script function is never called before a selection changes.
        ''' </summary>
        Public Property OnClientSelectedIndexChanging As String = ""

        ''' <summary>
        ''' Kept in view state. Until it is set it is the first item's value.
        ''' </summary>
        Public Property SelectedValue As String
            Get
                Dim value As String = CStr(ViewState("SelectedValue"))
                If value Is Nothing AndAlso Items.Count > 0 Then value = Items(0).Value
                Return If(value, "")
            End Get
            Set(value As String)
                ViewState("SelectedValue") = value
            End Set
        End Property

        Private Function FindItemByValue(value As String) As RadComboBoxItem
            For Each item As RadComboBoxItem In Items
                If item.Value = value Then Return item
            Next
            Return Nothing
        End Function

        Public Function LoadPostData(postDataKey As String, postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(postDataKey)
            If posted Is Nothing OrElse posted = SelectedValue Then Return False
            _oldValue = SelectedValue
            SelectedValue = posted
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            Dim oldItem As RadComboBoxItem = FindItemByValue(_oldValue)
            Dim newItem As RadComboBoxItem = FindItemByValue(SelectedValue)
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs(
                If(newItem Is Nothing, "", newItem.Text), If(oldItem Is Nothing, "", oldItem.Text), SelectedValue, _oldValue))
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If AutoPostBack Then
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim selected As RadComboBoxItem = FindItemByValue(SelectedValue)
            For Each item As RadComboBoxItem In Items
                writer.Write("<option value=""" & HttpUtility.HtmlAttributeEncode(item.Value) & """" &
                    If(item Is selected, " selected=""selected""", "") &
                    If(item.Font.Italic, " style=""font-style:italic""", "") & ">")
                writer.WriteEncodedText(item.Text)
                writer.Write("</option>")
            Next
        End Sub

    End Class

    ''' <summary>
    ''' A combo box item. Its Value is its Text until Value is set, as with ListItem.
    ''' </summary>
    Public Class RadComboBoxItem
        Inherits WebControl

        Private _value As String

        Public Property Text As String = ""
        Public Property ImageUrl As String = ""

        Public Property Value As String
            Get
                Return If(_value, Text)
            End Get
            Set(value As String)
                _value = value
            End Set
        End Property

    End Class

    Public Class RadComboBoxItemCollection
        Inherits Collection(Of RadComboBoxItem)
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs

        Public Sub New(text As String, oldText As String, value As String, oldValue As String)
            Me.Text = text
            Me.OldText = oldText
            Me.Value = value
            Me.OldValue = oldValue
        End Sub

        Public ReadOnly Property Text As String
        Public ReadOnly Property OldText As String
        Public ReadOnly Property Value As String
        Public ReadOnly Property OldValue As String
    End Class

End Namespace
