' Stand-in for Telerik UI for ASP.NET AJAX: RadMenu and its items, and the animation settings
' that the menu and the grid's filter menu carry.

Namespace Telerik.Web.UI

    ''' <summary>
    ''' Renders its items as nested lists. An item with sub-items opens them on click through a
    ''' details element, with no round trip. A leaf item posts back to the menu and raises
    ''' ItemClick, unless it is disabled or its PostBack is False.
    ''' </summary>
    Public Class RadMenu
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Event ItemClick As EventHandler(Of RadMenuEventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public ReadOnly Property Items As New RadMenuItemCollection()

        Public Property Skin As String = ""
        Public Property OnClientItemClicking As String = ""
        Public Property ClickToOpen As Boolean
        Public ReadOnly Property ExpandAnimation As New AnimationSettings()
        Public ReadOnly Property CollapseAnimation As New AnimationSettings()

        ''' <summary>
        ''' The first item, at any depth, whose Text is the given text.
        ''' </summary>
        Public Function FindItemByText(text As String) As RadMenuItem
            Return FindIn(Items, text)
        End Function

        Private Shared Function FindIn(group As RadMenuItemCollection, text As String) As RadMenuItem
            For Each item As RadMenuItem In group
                If item.Text = text Then Return item
                Dim found As RadMenuItem = FindIn(item.Items, text)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Page.ClientScript.ValidateEvent(UniqueID, eventArgument)
            ' The argument is the item's index path, such as "0:3".
            Dim group As RadMenuItemCollection = Items
            Dim item As RadMenuItem = Nothing
            For Each part As String In eventArgument.Split(":"c)
                Dim index As Integer
                If Not Integer.TryParse(part, index) OrElse index < 0 OrElse index >= group.Count Then Return
                item = group(index)
                group = item.Items
            Next
            If item IsNot Nothing AndAlso item.Enabled Then
                RaiseEvent ItemClick(Me, New RadMenuEventArgs(item))
            End If
        End Sub

        ' Only the id, the class and the attributes from the markup are written. The colours are
        ' left off, since the page makes them transparent.
        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "RadMenu")
            Attributes.AddAttributes(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            RenderGroup(writer, Items, "", "rmRootGroup")
        End Sub

        Private Sub RenderGroup(writer As HtmlTextWriter, group As RadMenuItemCollection, path As String, cssClass As String)
            writer.AddAttribute(HtmlTextWriterAttribute.Class, cssClass)
            writer.RenderBeginTag(HtmlTextWriterTag.Ul)
            For i As Integer = 0 To group.Count - 1
                Dim itemPath As String = If(path = "", "", path & ":") & i
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rmItem")
                writer.RenderBeginTag(HtmlTextWriterTag.Li)
                RenderItem(writer, group(i), itemPath)
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
        End Sub

        Private Sub RenderItem(writer As HtmlTextWriter, item As RadMenuItem, path As String)
            If item.Items.Count > 0 Then
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rmDetails")
                writer.RenderBeginTag("details")
                item.Attributes.AddAttributes(writer)
                writer.RenderBeginTag("summary")
                RenderItemContent(writer, item)
                writer.RenderEndTag()
                RenderGroup(writer, item.Items, path, "rmGroup")
                writer.RenderEndTag()
            ElseIf item.PostBack AndAlso item.Enabled Then
                item.Attributes.AddAttributes(writer)
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rmLink")
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(Me, path, True))
                writer.RenderBeginTag(HtmlTextWriterTag.A)
                RenderItemContent(writer, item)
                writer.RenderEndTag()
            Else
                item.Attributes.AddAttributes(writer)
                writer.AddAttribute(HtmlTextWriterAttribute.Class, If(item.Enabled, "rmLink", "rmLink rmDisabled"))
                writer.RenderBeginTag(HtmlTextWriterTag.Span)
                RenderItemContent(writer, item)
                writer.RenderEndTag()
            End If
        End Sub

        Private Sub RenderItemContent(writer As HtmlTextWriter, item As RadMenuItem)
            If item.ImageUrl <> "" Then
                writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveUrl(item.ImageUrl))
                ' An item with no text is named by its image's alt text.
                writer.AddAttribute(HtmlTextWriterAttribute.Alt, If(item.Text = "", "Actions", ""))
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rmImage")
                writer.RenderBeginTag(HtmlTextWriterTag.Img)
                writer.RenderEndTag()
            ElseIf item.Text = "" Then
                writer.Write("Actions")
            End If
            If item.Text <> "" Then
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rmText")
                writer.RenderBeginTag(HtmlTextWriterTag.Span)
                writer.WriteEncodedText(item.Text)
                writer.RenderEndTag()
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A menu item. It is never added to the page's control tree; the menu renders it.
    ''' </summary>
    Public Class RadMenuItem
        Inherits WebControl

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property ImageUrl As String = ""
        Public Property HoveredImageUrl As String = ""
        Public Property ExpandedImageUrl As String = ""
        Public Property FocusedCssClass As String = ""
        Public Property PostBack As Boolean = True
        Public ReadOnly Property GroupSettings As New MenuItemGroupSettings()
        Public ReadOnly Property Items As New RadMenuItemCollection()

    End Class

    Public Class RadMenuItemCollection
        Inherits Collection(Of RadMenuItem)
    End Class

    Public Class MenuItemGroupSettings
        Public Property OffsetX As Integer
        Public Property OffsetY As Integer
    End Class

    Public Class RadMenuEventArgs
        Inherits EventArgs

        Public Sub New(item As RadMenuItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As RadMenuItem
    End Class

    Public Class AnimationSettings
        Public Property Type As AnimationType = AnimationType.None
        Public Property Duration As Integer
    End Class

    Public Enum AnimationType
        None
        OutQuint
    End Enum

End Namespace
