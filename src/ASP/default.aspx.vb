' Builds the whole control tree of an administrative user-accounts page: head links and script
' blocks, then a form with a script manager, an ajax manager and one ajax panel. The panel holds
' license-count labels, a hierarchical user grid, action links and two command combo boxes. Each
' Build method creates one control, configures it, wires its handlers and returns it to a parent
' that adds children in rendered order. FrameworkInitialize drives the build on every request,
' using a string resource and dependency list cached in shared fields by the first constructor.
' Grid and repeater templates run per item, and Bind handlers fill values from each row.
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' The class derives from the page's code-behind type. Fields such as RadGrid1, litHead and
    ''' TotalLicenseCount are not declared here, so they are inherited, and this class assigns them
    ''' as it builds controls. They hold controls only after BuildControlTree has run.
    ''' </summary>
    Public Class admin_users_default_aspx
        Inherits Global.admin_users_default

        ''' <summary>
        ''' Shared by all instances of the page. It becomes True once a constructor has filled the
        ''' two shared fields below, so later instances reuse the cached values instead of reading
        ''' them again.
        ''' </summary>
        Private Shared initialized As Boolean
        ''' <summary>
        ''' Holds the page's string resource. FrameworkInitialize hands it to
        ''' SetStringResourcePointer, so that WriteUTF8ResourceString in the two code-block render
        ''' methods can read its offset and length slices.
        ''' </summary>
        Private Shared stringResource As Object
        ''' <summary>
        ''' Cached dependency set for the markup file and its code-behind file. Every instance
        ''' registers it in FrameworkInitialize, which ties the page to changes in either file.
        ''' </summary>
        Private Shared wrappedFileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            ' Set on each instance before anything else, because "~/" paths and the dependency
            ' paths are resolved against this virtual path.
            Me.AppRelativeVirtualPath = "~/admin/users/Default.aspx"
            ' The shared work runs only while the flag is False. The flag is set last, after both
            ' shared fields have values.
            If Not initialized Then
                stringResource = Me.ReadStringResource()
                ' dependencies(1) declares two slots, index 0 and index 1, one for each file
                ' listed below.
                Dim dependencies(1) As String
                dependencies(0) = "~/admin/users/Default.aspx"
                dependencies(1) = "~/admin/users/default.aspx.vb"
                wrappedFileDependencies = GetWrappedFileDependencies(dependencies)
                initialized = True
            End If
        End Sub

        ''' <summary>
        ''' Returning False turns off name-based wiring of page events such as Page_Load. Handlers
        ''' on this page run only when attached explicitly, as the Bind handlers and
        ''' RadMenu1_ItemClick are attached with AddHandler.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function BuildStylesheetLink() As HtmlLink
            ' The Href starts with "~/", so the head resolves it against the application root.
            ' HtmlLink has only Href as a typed property, so rel and type are written as raw
            ' attributes through IAttributeAccessor.
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildMenuStylesheetLink() As HtmlLink
            ' Same shape as BuildStylesheetLink, for the menu skin sheet. BuildHead1 adds it
            ' second, so its rules come after those of the main sheet.
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/Menu.Metro.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildTitle() As HtmlTitle
            ' The title is created empty and gets no ID or field, so only the head holds a
            ' reference to it.
            Dim pageTitle As New HtmlTitle()
            Return pageTitle
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildLitHead() As Literal
            Dim headLiteral As New Literal()
            ' Storing the literal in the inherited litHead field gives page code a handle for
            ' putting markup into the head. With no Text, the literal renders nothing.
            litHead = headLiteral
            headLiteral.ID = "litHead"
            Return headLiteral
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildStyleCodeBlock() As Telerik.Web.UI.RadCodeBlock
            Dim codeBlock As New Telerik.Web.UI.RadCodeBlock()
            ' This block has no ID or field. Its output comes entirely from the render delegate
            ' rather than from parsed children, so a change to this block means a change to
            ' RenderStyleCodeBlock and its resource offsets.
            codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderStyleCodeBlock))
            Return codeBlock
        End Function

        Private Sub RenderStyleCodeBlock(ByVal output As HtmlTextWriter, ByVal parameterContainer As Control)
            ' Writes two slices of the page's UTF-8 string resource, each given as an offset and a
            ' length, with the sprite URL written between them. The slices are contiguous: 0 + 256
            ' = 256, and 256 + 85 = 341, which is where RenderRadCodeBlock1 starts reading.
            Me.WriteUTF8ResourceString(output, 0, 256, True)
            ' Resolves the URL of the Metro sprite image embedded in the assembly that defines
            ' RadGrid. The URL is written between the two resource slices, so the style text
            ' around it can point at the sprite.
            output.Write(Telerik.Web.SkinRegistrar.GetWebResourceUrl(Me.Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png"))
            Me.WriteUTF8ResourceString(output, 256, 85, True)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildRadCodeBlock1() As Telerik.Web.UI.RadCodeBlock
            Dim codeBlock As New Telerik.Web.UI.RadCodeBlock()
            ' Unlike the style block, this block is kept in the RadCodeBlock1 field and has an ID.
            RadCodeBlock1 = codeBlock
            codeBlock.ID = "RadCodeBlock1"
            codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderRadCodeBlock1))
            Return codeBlock
        End Function

        Private Sub RenderRadCodeBlock1(ByVal output As HtmlTextWriter, ByVal parameterContainer As Control)
            ' Continues from offset 341 for 76 bytes. 341 + 76 = 417, which is exactly where
            ' the second slice begins, so the ClientID written between the two slices is the only
            ' run-time value in this script block.
            Me.WriteUTF8ResourceString(output, 341, 76, True)
            ' RadAjaxManager1 is assigned in BuildForm1. That runs after BuildHead1 has built this
            ' block, but well before anything renders, so the field is set by the time this
            ' delegate writes its ClientID.
            output.Write(RadAjaxManager1.ClientID)
            Me.WriteUTF8ResourceString(output, 417, 357, True)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildHead1() As HtmlHead
            ' The head is created with the tag name "head" and stored in Head1. Its children
            ' render in the order they are added below: main stylesheet, menu stylesheet, two
            ' script includes, title, litHead, style block, script block.
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim stylesheetLink As HtmlLink = BuildStylesheetLink()
            Dim menuStylesheetLink As HtmlLink
            Dim pageTitle As HtmlTitle
            Dim headLiteral As Literal
            Dim styleBlock, scriptBlock As Telerik.Web.UI.RadCodeBlock
            ' Children are added through IParserAccessor, the same path markup parsing uses, so
            ' each one lands in the head's Controls collection in call order.
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(stylesheetLink)
            menuStylesheetLink = BuildMenuStylesheetLink()
            parser.AddParsedSubObject(menuStylesheetLink)
            ' Both script paths are root-relative strings, so unlike the "~/" stylesheet paths
            ' they are not adjusted for an application in a virtual directory. jQuery is listed
            ' first, so it loads before the second library.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8000.min.js""></script>" & vbCrLf))
            pageTitle = BuildTitle()
            parser.AddParsedSubObject(pageTitle)
            headLiteral = BuildLitHead()
            parser.AddParsedSubObject(headLiteral)
            styleBlock = BuildStyleCodeBlock()
            parser.AddParsedSubObject(styleBlock)
            ' The script block goes in last. Its resource slices, 341 to 417 and 417 to 774, are
            ' therefore written after the style block's slices, 0 to 341.
            scriptBlock = BuildRadCodeBlock1()
            parser.AddParsedSubObject(scriptBlock)
            Return head
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildRadScriptManager1() As Telerik.Web.UI.RadScriptManager
            Dim scriptManager As New Telerik.Web.UI.RadScriptManager()
            RadScriptManager1 = scriptManager
            scriptManager.ID = "RadScriptManager1"
            ' AsyncPostBackTimeout is measured in seconds, so 3600 lets a partial postback run for
            ' up to one hour before it times out.
            scriptManager.AsyncPostBackTimeout = 3600
            Return scriptManager
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildAjaxClientEvents(ByVal clientEvents As Telerik.Web.UI.AjaxClientEvents)
            ' Only the name of the handler is given. The browser must define a function called
            ' onRequestStart, which runs before each ajax request that the manager sends.
            clientEvents.OnRequestStart = "onRequestStart"
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildManagerGridUpdate() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "RadGrid1"
            ' Inline mode wraps the updated control in an inline span instead of a block div, so
            ' the ajax wrapper does not add a line break around the grid.
            updated.UpdatePanelRenderMode = UpdatePanelRenderMode.Inline
            Return updated
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildManagerTotalLicenseUpdate() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "TotalLicenseCount"
            updated.UpdatePanelRenderMode = UpdatePanelRenderMode.Inline
            Return updated
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildManagerAvailableLicenseUpdate() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "AvailableLicenseCount"
            updated.UpdatePanelRenderMode = UpdatePanelRenderMode.Inline
            Return updated
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildManagerUpdatedControls(ByVal updatedControls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
            ' With RadAjaxManager1 as the initiator, a request refreshes three targets: the grid
            ' and both license-count labels.
            Dim gridUpdate As Telerik.Web.UI.AjaxUpdatedControl = BuildManagerGridUpdate()
            updatedControls.Add(gridUpdate)
            Dim totalUpdate As Telerik.Web.UI.AjaxUpdatedControl = BuildManagerTotalLicenseUpdate()
            updatedControls.Add(totalUpdate)
            Dim availableUpdate As Telerik.Web.UI.AjaxUpdatedControl = BuildManagerAvailableLicenseUpdate()
            updatedControls.Add(availableUpdate)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildManagerAjaxSetting() As Telerik.Web.UI.AjaxSetting
            Dim setting As New Telerik.Web.UI.AjaxSetting()
            setting.AjaxControlID = "RadAjaxManager1"
            ' The AjaxUpdatedControls collection belongs to the setting and is filled in place, so
            ' the setting already holds its three targets when it is returned.
            BuildManagerUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildGridSettingGridUpdate() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            ' Unlike the manager's grid entry, this one leaves UpdatePanelRenderMode at its
            ' default. When the grid updates itself, its wrapper uses the default block mode
            ' rather than an inline span.
            updated.ControlID = "RadGrid1"
            Return updated
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildGridSettingTotalLicenseUpdate() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "TotalLicenseCount"
            updated.UpdatePanelRenderMode = UpdatePanelRenderMode.Inline
            Return updated
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildGridSettingAvailableLicenseUpdate() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "AvailableLicenseCount"
            updated.UpdatePanelRenderMode = UpdatePanelRenderMode.Inline
            Return updated
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildGridSettingUpdatedControls(ByVal updatedControls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
            ' A request started by RadGrid1, for example paging, sorting, filtering or a row
            ' command, refreshes the grid and both license counts together.
            Dim gridUpdate As Telerik.Web.UI.AjaxUpdatedControl = BuildGridSettingGridUpdate()
            updatedControls.Add(gridUpdate)
            Dim totalUpdate As Telerik.Web.UI.AjaxUpdatedControl = BuildGridSettingTotalLicenseUpdate()
            updatedControls.Add(totalUpdate)
            Dim availableUpdate As Telerik.Web.UI.AjaxUpdatedControl = BuildGridSettingAvailableLicenseUpdate()
            updatedControls.Add(availableUpdate)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildGridAjaxSetting() As Telerik.Web.UI.AjaxSetting
            Dim setting As New Telerik.Web.UI.AjaxSetting()
            ' AjaxControlID must equal the initiating control's ID. "RadGrid1" matches the ID set
            ' in BuildRadGrid1, so renaming either one alone breaks the link between them.
            setting.AjaxControlID = "RadGrid1"
            BuildGridSettingUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildExportSettingGridUpdate() As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = "RadGrid1"
            Return updated
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildExportSettingUpdatedControls(ByVal updatedControls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
            ' The export initiator refreshes only the grid and leaves both license counts
            ' untouched.
            Dim gridUpdate As Telerik.Web.UI.AjaxUpdatedControl = BuildExportSettingGridUpdate()
            updatedControls.Add(gridUpdate)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildExportAjaxSetting() As Telerik.Web.UI.AjaxSetting
            Dim setting As New Telerik.Web.UI.AjaxSetting()
            setting.AjaxControlID = "ExportButton"
            BuildExportSettingUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildAjaxSettings(ByVal settings As Telerik.Web.UI.AjaxSettingsCollection)
            ' Three settings are registered, each keyed by its initiator: the manager, the grid
            ' and the export button.
            Dim managerSetting As Telerik.Web.UI.AjaxSetting = BuildManagerAjaxSetting()
            settings.Add(managerSetting)
            Dim gridSetting As Telerik.Web.UI.AjaxSetting = BuildGridAjaxSetting()
            settings.Add(gridSetting)
            Dim exportSetting As Telerik.Web.UI.AjaxSetting = BuildExportAjaxSetting()
            settings.Add(exportSetting)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildRadAjaxManager1() As Telerik.Web.UI.RadAjaxManager
            Dim manager As New Telerik.Web.UI.RadAjaxManager()
            RadAjaxManager1 = manager
            ' The theme's stylesheet skin is applied before the ID and other properties are set,
            ' so the explicit values that follow override anything the skin provides. Most
            ' controls in this class repeat this pattern.
            manager.ApplyStyleSheetSkin(Me)
            manager.ID = "RadAjaxManager1"
            ' The timeout goes in as a raw attribute string rather than a typed property. On
            ' RadScriptManager1 the same 3600-second limit is set through the property.
            CType(manager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            BuildAjaxClientEvents(manager.ClientEvents)
            ' Client events go in before the ajax settings. The settings are then filled from the
            ' three per-initiator builders.
            BuildAjaxSettings(manager.AjaxSettings)
            Return manager
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildImage2() As Image
            Dim icon As New Image()
            ' This is the title icon shown before the text " User Accounts". Baseline alignment
            ' sets it on the text's baseline, while Image1 and Image3 use AbsMiddle.
            Image2 = icon
            icon.ApplyStyleSheetSkin(Me)
            icon.ID = "Image2"
            icon.ImageUrl = "~/images/black-user-accounts-16.png"
            icon.ImageAlign = ImageAlign.Baseline
            Return icon
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildImage1() As Image
            Dim icon As New Image()
            ' Image1 and Image3 differ only in ID. Each one sits before one of the two
            ' license-count labels.
            Image1 = icon
            icon.ApplyStyleSheetSkin(Me)
            icon.ID = "Image1"
            icon.ImageUrl = "~/images/red-info-16.png"
            icon.ImageAlign = ImageAlign.AbsMiddle
            Return icon
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildTotalLicenseCount() As Label
            Dim countLabel As New Label()
            ' The label starts empty and bold. Its ID matches the TotalLicenseCount entries in
            ' both the manager and the grid ajax settings, which lets a partial update refresh it.
            TotalLicenseCount = countLabel
            countLabel.ApplyStyleSheetSkin(Me)
            countLabel.ID = "TotalLicenseCount"
            countLabel.Text = ""
            countLabel.Font.Bold = True
            Return countLabel
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildImage3() As Image
            Dim icon As New Image()
            Image3 = icon
            icon.ApplyStyleSheetSkin(Me)
            icon.ID = "Image3"
            icon.ImageUrl = "~/images/red-info-16.png"
            icon.ImageAlign = ImageAlign.AbsMiddle
            Return icon
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildAvailableLicenseCount() As Label
            Dim countLabel As New Label()
            AvailableLicenseCount = countLabel
            countLabel.ApplyStyleSheetSkin(Me)
            countLabel.ID = "AvailableLicenseCount"
            countLabel.Text = ""
            countLabel.Font.Bold = True
            Return countLabel
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildNestedUserIdLabel() As Label
            ' A new label is created for every nested view. It is never shown, but its Text, the
            ' row's UserID, is read back by ExtractNestedViewValues through FindControl("Label1").
            Dim idLabel As New Label()
            idLabel.TemplateControl = Me
            idLabel.ApplyStyleSheetSkin(Me)
            idLabel.ID = "Label1"
            idLabel.Visible = False
            ' The DataBinding handler runs when the nested view binds and copies the master row's
            ' UserID into the label.
            AddHandler idLabel.DataBinding, AddressOf BindNestedUserIdLabel
            Return idLabel
        End Function

        Public Sub BindNestedUserIdLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim idLabel As Label = CType(sender, Label)
            container = CType(idLabel.BindingContainer, Telerik.Web.UI.GridItem)
            ' Text is set only when the page reports a current data item. Eval then reads UserID
            ' from that same item.
            If Me.Page.GetDataItem() IsNot Nothing Then
                ' Unlike the visible UserID link text, the value here is not HTML-encoded, because
                ' the label never renders.
                idLabel.Text = Convert.ToString(Me.Eval("UserID"), CultureInfo.CurrentCulture)
            End If
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildSecurityGroupImage() As Image
            Dim icon As New Image()
            ' TemplateControl ties the image to this page, so its "~/" image URLs resolve against
            ' the page's path.
            icon.TemplateControl = Me
            icon.ApplyStyleSheetSkin(Me)
            icon.ID = "SecurityGroupImage"
            icon.BorderWidth = New Unit(0, UnitType.Pixel)
            ' Size and alignment are written as a raw Style attribute, so the icon is drawn at 12
            ' by 12 pixels whatever the size of the image file.
            CType(icon, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle; width: 12px; height: 12px;")
            AddHandler icon.DataBinding, AddressOf BindSecurityGroupImage
            Return icon
        End Function

        Public Sub BindSecurityGroupImage(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As RepeaterItem
            Dim icon As Image = CType(sender, Image)
            container = CType(icon.BindingContainer, RepeaterItem)
            ' The group type chooses the icon. An ADSecurityGroup value equal to "1" gives
            ' securitygroups.png, and any other value gives securitygroupslocal.png.
            icon.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "ADSecurityGroup") = "1", "~/images/securitygroups.png", "~/images/securitygroupslocal.png"), CultureInfo.CurrentCulture)
            ' The alt text uses the same test as the icon, so icon and description always match
            ' for a row.
            CType(icon, IAttributeAccessor).SetAttribute("alt", Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "ADSecurityGroup") = "1", "Active Directory Security Group", "Local Security Group"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildSecurityGroupText() As DataBoundLiteralControl
            ' Three static strings and two bound strings render interleaved as static 0, bound 0,
            ' static 1, bound 1, static 2. That gives indent, group name, line break and indent,
            ' description, then "<br />" and the closing </div> of the div opened in
            ' BuildRepeaterItemTemplate.
            Dim boundLiteral As New DataBoundLiteralControl(3, 2)
            boundLiteral.TemplateControl = Me
            boundLiteral.SetStaticString(0, vbCrLf & "                     ")
            boundLiteral.SetStaticString(1, vbCrLf & "                     ")
            boundLiteral.SetStaticString(2, vbCrLf & "                     <br />" & vbCrLf & "                </div>" & vbCrLf & vbCrLf & "          ")
            AddHandler boundLiteral.DataBinding, AddressOf BindSecurityGroupText
            Return boundLiteral
        End Function

        Public Sub BindSecurityGroupText(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As RepeaterItem
            Dim boundLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(boundLiteral.BindingContainer, RepeaterItem)
            ' Group names are HTML-encoded before output. A name such as "Ops & Dev" renders as
            ' "Ops &amp; Dev".
            boundLiteral.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "SecurityGroupName")), CultureInfo.CurrentCulture))
            ' The query wraps Description in parentheses. An empty description therefore arrives
            ' as "()" and this test outputs nothing, while "Finance" arrives as "(Finance)" and is
            ' shown encoded. IIf evaluates both branches, so the encode runs twice on every item.
            boundLiteral.SetDataBoundString(1, Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Description")) <> "()", HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Description")), ""), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildRepeaterItemTemplate(ByVal templateContainer As Control)
            Dim icon As Image
            Dim boundLiteral As DataBoundLiteralControl
            Dim parser As IParserAccessor = templateContainer
            ' Opens the indented div that static string 2 of the item's bound literal closes. The
            ' two literals must be changed together, or the markup becomes unbalanced.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "             " & vbCrLf & "                 <div style=""padding-left: 125px; padding-bottom: 5px;"">" & vbCrLf & "                     "))
            icon = BuildSecurityGroupImage()
            parser.AddParsedSubObject(icon)
            boundLiteral = BuildSecurityGroupText()
            parser.AddParsedSubObject(boundLiteral)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildSecurityGroupsRepeater() As Repeater
            Dim groupRepeater As New Repeater()
            ' A repeater is built inside every nested view. Its DataSourceID makes it pull rows
            ' from SqlDataSource2 by ID when it binds, rather than being given a DataSource
            ' object.
            groupRepeater.TemplateControl = Me
            ' CompiledTemplateBuilder calls BuildRepeaterItemTemplate once for each repeater item,
            ' so each item gets its own image and bound literal.
            groupRepeater.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildRepeaterItemTemplate))
            groupRepeater.ID = "Repeater1"
            groupRepeater.DataSourceID = "SqlDataSource2"
            Return groupRepeater
        End Function

        ''' <summary>
        ''' The grid runs this template once for each master row's nested view. It adds the hidden
        ''' UserID label first and the security-group repeater after it, with whitespace literals
        ''' between them.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub BuildNestedViewTemplate(ByVal templateContainer As Control)
            Dim idLabel As Label
            Dim groupRepeater As Repeater
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <!-- Don't need to see the following label - it's just there so we can test in the RadGrid1_PreRender method if we need to hide the expansion arrow image if there are no records -->" & vbCrLf & "        "))
            idLabel = BuildNestedUserIdLabel()
            parser.AddParsedSubObject(idLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        " & vbCrLf & "        "))
            groupRepeater = BuildSecurityGroupsRepeater()
            parser.AddParsedSubObject(groupRepeater)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        End Sub

        <DebuggerNonUserCode()>
        Public Function ExtractNestedViewValues(ByVal templateContainer As Control) As IOrderedDictionary
            Dim values As OrderedDictionary
            Dim idLabel As Label = CType(templateContainer.FindControl("Label1"), Label)
            values = New OrderedDictionary()
            If idLabel IsNot Nothing Then
                values("UserID") = idLabel.Text
            End If
            Return values
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildAddToGroupsMenuItem() As Telerik.Web.UI.RadMenuItem
            ' Every row-menu sub-item has the same shape: skin, BaseColor focus class, text, icon
            ' and a pointer cursor. None sets Value, so Text is the only per-item value the click
            ' handlers receive.
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Add to Local Security Groups"
            item.ImageUrl = "~/images/black-membership-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildDeleteMenuItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Delete"
            item.ImageUrl = "~/images/black-delete-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildImpersonateMenuItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Impersonate Users Account"
            item.ImageUrl = "~/images/black-impersonate-user-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildResendWelcomeMenuItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Resend Welcome Email"
            ' Shares its icon with "View Email Notifications", so the two items differ only in
            ' Text.
            item.ImageUrl = "~/images/black-email-templates-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildResetUapsMenuItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Reset Any Accepted UAPs For User"
            item.ImageUrl = "~/images/black-undo-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildSetExpiryMenuItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Set Expiry Date"
            item.ImageUrl = "~/images/black-history-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildToggleStatusMenuItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Toggle Status - Enabled or Disabled"
            item.ImageUrl = "~/images/black-toggle-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildViewEmailsMenuItem() As Telerik.Web.UI.RadMenuItem
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "View Email Notifications"
            item.ImageUrl = "~/images/black-email-templates-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildActionSubItems(ByVal items As Telerik.Web.UI.RadMenuItemCollection)
            ' Sub-items appear in the drop-down in the order they are added here: eight items from
            ' "Add to Local Security Groups" down to "View Email Notifications".
            Dim addToGroupsItem As Telerik.Web.UI.RadMenuItem = BuildAddToGroupsMenuItem()
            items.Add(addToGroupsItem)
            Dim deleteItem As Telerik.Web.UI.RadMenuItem = BuildDeleteMenuItem()
            items.Add(deleteItem)
            Dim impersonateItem As Telerik.Web.UI.RadMenuItem = BuildImpersonateMenuItem()
            items.Add(impersonateItem)
            Dim resendWelcomeItem As Telerik.Web.UI.RadMenuItem = BuildResendWelcomeMenuItem()
            items.Add(resendWelcomeItem)
            Dim resetUapsItem As Telerik.Web.UI.RadMenuItem = BuildResetUapsMenuItem()
            items.Add(resetUapsItem)
            Dim setExpiryItem As Telerik.Web.UI.RadMenuItem = BuildSetExpiryMenuItem()
            items.Add(setExpiryItem)
            Dim toggleStatusItem As Telerik.Web.UI.RadMenuItem = BuildToggleStatusMenuItem()
            items.Add(toggleStatusItem)
            Dim viewEmailsItem As Telerik.Web.UI.RadMenuItem = BuildViewEmailsMenuItem()
            items.Add(viewEmailsItem)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildActionsMenuItem() As Telerik.Web.UI.RadMenuItem
            ' The single root item has no text and shows only the action3 image, switching to the
            ' hover and expanded images. Its drop-down opens 1 pixel to the right of and 2 pixels
            ' below the item.
            Dim item As New Telerik.Web.UI.RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.GroupSettings.OffsetY = 2
            item.GroupSettings.OffsetX = 1
            ' PostBack False stops a click on the root item from posting back. Only the sub-items,
            ' which keep their default PostBack setting, can reach the server click handler.
            item.PostBack = False
            CType(item, IAttributeAccessor).SetAttribute("style", "height:18px; margin-top: -2px; cursor: pointer;")
            item.ImageUrl = "~/images/action3.png"
            item.HoveredImageUrl = "~/images/action3_hover.png"
            item.ExpandedImageUrl = "~/images/action3_expanded.png"
            BuildActionSubItems(item.Items)
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildActionsMenuItems(ByVal items As Telerik.Web.UI.RadMenuItemCollection)
            Dim actionsItem As Telerik.Web.UI.RadMenuItem = BuildActionsMenuItem()
            items.Add(actionsItem)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildActionsMenu() As Telerik.Web.UI.RadMenu
            ' The Actions column template builds a separate menu for every grid row. The shared ID
            ' "RadMenu1" still gives each menu a distinct client ID, because each grid item is a
            ' naming container.
            Dim actionsMenu As New Telerik.Web.UI.RadMenu()
            actionsMenu.TemplateControl = Me
            actionsMenu.ApplyStyleSheetSkin(Me)
            actionsMenu.ID = "RadMenu1"
            actionsMenu.Skin = "Metro"
            CType(actionsMenu, IAttributeAccessor).SetAttribute("style", "padding-left: 15px; z-index: 10;")
            ' onGridMenuClicked runs in the browser before a click is processed and can cancel it.
            ' RadMenu1_ItemClick, attached below, runs on the server only for clicks that go on to
            ' post back.
            actionsMenu.OnClientItemClicking = "onGridMenuClicked"
            ' The border, background and text colors are all transparent, so only the item images
            ' show over the row background.
            actionsMenu.BorderColor = System.Drawing.Color.Transparent
            actionsMenu.BackColor = System.Drawing.Color.Transparent
            actionsMenu.ForeColor = System.Drawing.Color.Transparent
            actionsMenu.ClickToOpen = True
            ' Animation durations are in milliseconds, so a value of 1 makes expand and collapse
            ' effectively instant.
            actionsMenu.ExpandAnimation.Duration = 1
            actionsMenu.CollapseAnimation.Duration = 1
            BuildActionsMenuItems(actionsMenu.Items)
            AddHandler actionsMenu.ItemClick, AddressOf RadMenu1_ItemClick
            Return actionsMenu
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildActionsTemplate(ByVal templateContainer As Control)
            Dim actionsMenu As Telerik.Web.UI.RadMenu
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            actionsMenu = BuildActionsMenu()
            parser.AddParsedSubObject(actionsMenu)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildActionsColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            ' Nothing is passed as the extract method, so this template is bound one way only and
            ' no values are read back from it.
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildActionsTemplate), Nothing)
            column.UniqueName = "ActionsColumn"
            column.HeaderText = "Actions"
            ' The column sets no DataField, so it has nothing to filter on, and its filter box is
            ' turned off.
            column.AllowFiltering = False
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.Width = New Unit(60, UnitType.Pixel)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildClientSelectColumn() As Telerik.Web.UI.GridClientSelectColumn
            ' Renders a checkbox in each row and one in the header. Because BuildSelecting sets
            ' UseClientSelectColumnOnly, these checkboxes are the only way to select rows, and
            ' AllowMultiRowSelection lets several rows be ticked at once.
            Dim column As New Telerik.Web.UI.GridClientSelectColumn()
            column.UniqueName = "ClientSelectColumn"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
            column.HeaderStyle.Width = New Unit(30, UnitType.Pixel)
            column.ItemStyle.Width = New Unit(30, UnitType.Pixel)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildUserIdLinkText() As DataBoundLiteralControl
            ' One static string, never set, and one bound string, so the only thing rendered
            ' inside the link is the encoded UserID.
            Dim boundLiteral As New DataBoundLiteralControl(1, 1)
            AddHandler boundLiteral.DataBinding, AddressOf BindUserIdLinkText
            Return boundLiteral
        End Function

        Public Sub BindUserIdLinkText(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim boundLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(boundLiteral.BindingContainer, Telerik.Web.UI.GridItem)
            ' Me.Eval reads UserID from the page's current binding item, which is this row's data
            ' item while the cell binds. The value is HTML-encoded for display.
            boundLiteral.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("UserID")), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildUserIdLink() As LinkButton
            Dim button As New LinkButton()
            button.TemplateControl = Me
            button.ApplyStyleSheetSkin(Me)
            button.ID = "LinkButton1"
            button.CssClass = "GridHyperlink"
            ' When clicked, CommandName "EditUser", with the row's UserID as CommandArgument,
            ' bubbles up through the grid item to the grid's ItemCommand event.
            button.CommandName = "EditUser"
            Dim boundLiteral As DataBoundLiteralControl = BuildUserIdLinkText()
            Dim parser As IParserAccessor = button
            ' The bound literal is added as a parsed child, so the link renders it as its content
            ' instead of a Text value.
            parser.AddParsedSubObject(boundLiteral)
            ' The button's own DataBinding runs before its child literal's, setting
            ' CommandArgument first. Both read UserID from the same row.
            AddHandler button.DataBinding, AddressOf BindUserIdLink
            Return button
        End Function

        Public Sub BindUserIdLink(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim button As LinkButton = CType(sender, LinkButton)
            container = CType(button.BindingContainer, Telerik.Web.UI.GridItem)
            ' The handler receives the HTML-encoded UserID. For example, an ID of o'neil arrives
            ' as o&#39;neil, and &, <, > and " are entity-encoded in the same way.
            button.CommandArgument = Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("UserID").ToString()), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildUserIdTemplate(ByVal templateContainer As Control)
            Dim button As LinkButton
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            button = BuildUserIdLink()
            parser.AddParsedSubObject(button)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildUserIdColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            ' The column keeps DataField, SortExpression and filter settings, so the grid can sort
            ' and filter on UserID even though each cell holds a templated link.
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildUserIdTemplate), Nothing)
            column.UniqueName = "UserID"
            column.DataField = "UserID"
            column.SortExpression = "UserID"
            column.HeaderText = "UserID"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            ' AutoPostBackOnFilter posts back when the filter text is committed. The default
            ' function is Contains, so "adm" matches any UserID containing "adm".
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildFirstNameText() As DataBoundLiteralControl
            Dim boundLiteral As New DataBoundLiteralControl(1, 1)
            boundLiteral.TemplateControl = Me
            AddHandler boundLiteral.DataBinding, AddressOf BindFirstNameText
            Return boundLiteral
        End Function

        Public Sub BindFirstNameText(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim boundLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(boundLiteral.BindingContainer, Telerik.Web.UI.GridItem)
            ' The text columns all follow this pattern: Eval the field, call ToString, HtmlEncode
            ' the result and store it in bound slot 0. A DBNull value turns into an empty string,
            ' so a missing name renders as a blank cell.
            boundLiteral.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("FirstName").ToString()), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildFirstNameTemplate(ByVal templateContainer As Control)
            Dim boundLiteral As DataBoundLiteralControl = BuildFirstNameText()
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(boundLiteral)
        End Sub

        ''' <summary>
        ''' The body is empty, so calling it leaves the column's item style exactly as the column
        ''' created it. The other empty ItemStyle builders behave the same way.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub BuildFirstNameItemStyle(ByVal itemStyle As TableItemStyle)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildFirstNameColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildFirstNameTemplate), Nothing)
            column.DataField = "FirstName"
            column.UniqueName = "FirstName"
            column.SortExpression = "FirstName"
            column.HeaderText = "First Name"
            ' DataType String tells the grid to treat the column's values as text when it sorts
            ' and filters.
            column.DataType = GetType(String)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            BuildFirstNameItemStyle(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildSurnameText() As DataBoundLiteralControl
            Dim boundLiteral As New DataBoundLiteralControl(1, 1)
            boundLiteral.TemplateControl = Me
            AddHandler boundLiteral.DataBinding, AddressOf BindSurnameText
            Return boundLiteral
        End Function

        Public Sub BindSurnameText(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim boundLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(boundLiteral.BindingContainer, Telerik.Web.UI.GridItem)
            boundLiteral.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("Surname").ToString()), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildSurnameTemplate(ByVal templateContainer As Control)
            Dim boundLiteral As DataBoundLiteralControl = BuildSurnameText()
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(boundLiteral)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildSurnameItemStyle(ByVal itemStyle As TableItemStyle)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildSurnameColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildSurnameTemplate), Nothing)
            column.DataField = "Surname"
            column.UniqueName = "Surname"
            column.SortExpression = "Surname"
            column.HeaderText = "Surname"
            column.DataType = GetType(String)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            BuildSurnameItemStyle(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildSiteLocationText() As DataBoundLiteralControl
            Dim boundLiteral As New DataBoundLiteralControl(1, 1)
            boundLiteral.TemplateControl = Me
            AddHandler boundLiteral.DataBinding, AddressOf BindSiteLocationText
            Return boundLiteral
        End Function

        Public Sub BindSiteLocationText(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim boundLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(boundLiteral.BindingContainer, Telerik.Web.UI.GridItem)
            boundLiteral.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("SiteLocation").ToString()), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildSiteLocationTemplate(ByVal templateContainer As Control)
            Dim boundLiteral As DataBoundLiteralControl = BuildSiteLocationText()
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(boundLiteral)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildSiteLocationItemStyle(ByVal itemStyle As TableItemStyle)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildSiteLocationColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildSiteLocationTemplate), Nothing)
            column.DataField = "SiteLocation"
            column.UniqueName = "SiteLocation"
            column.SortExpression = "SiteLocation"
            column.HeaderText = "Site Location"
            column.DataType = GetType(String)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            BuildSiteLocationItemStyle(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildEmailText() As DataBoundLiteralControl
            Dim boundLiteral As New DataBoundLiteralControl(3, 2)
            boundLiteral.TemplateControl = Me
            boundLiteral.SetStaticString(0, vbCrLf & "             <a href=""mailto:")
            ' The mouseover handler sets the browser's status text to empty and returns true.
            ' Static string 1 closes the href, adds that handler and the GridHyperlink class, then
            ' opens the link text.
            boundLiteral.SetStaticString(1, ";"" onmouseover=""status=''; return true;"" class=""GridHyperlink"">")
            boundLiteral.SetStaticString(2, "</a>" & vbCrLf & "            ")
            AddHandler boundLiteral.DataBinding, AddressOf BindEmailText
            Return boundLiteral
        End Function

        Public Sub BindEmailText(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim boundLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(boundLiteral.BindingContainer, Telerik.Web.UI.GridItem)
            ' The same encoded address fills both the href and the visible text. An address
            ' containing "&" appears as "&amp;" in both places, and the browser decodes it back to
            ' "&".
            boundLiteral.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("EmailAddress").ToString()), CultureInfo.CurrentCulture))
            boundLiteral.SetDataBoundString(1, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("EmailAddress").ToString()), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildEmailTemplate(ByVal templateContainer As Control)
            Dim boundLiteral As DataBoundLiteralControl = BuildEmailText()
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(boundLiteral)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildEmailColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildEmailTemplate), Nothing)
            column.UniqueName = "EmailAddress"
            column.DataField = "EmailAddress"
            column.SortExpression = "EmailAddress"
            column.HeaderText = "Email"
            column.DataType = GetType(String)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildDepartmentText() As DataBoundLiteralControl
            Dim boundLiteral As New DataBoundLiteralControl(2, 1)
            boundLiteral.TemplateControl = Me
            ' Two static strings surround one bound string: a newline and three tabs, the
            ' department text, then a newline and two tabs.
            boundLiteral.SetStaticString(0, vbCrLf & vbTab & vbTab & vbTab)
            boundLiteral.SetStaticString(1, vbCrLf & vbTab & vbTab)
            AddHandler boundLiteral.DataBinding, AddressOf BindDepartmentText
            Return boundLiteral
        End Function

        Public Sub BindDepartmentText(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim boundLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(boundLiteral.BindingContainer, Telerik.Web.UI.GridItem)
            ' A null or empty Department renders as &nbsp; so the cell keeps its height. "R&D"
            ' renders as "R&amp;D". IIf evaluates both branches, so both encodes run on every row.
            boundLiteral.SetDataBoundString(0, Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Department").ToString()) = "", "&nbsp;", HttpUtility.HtmlEncode(Me.Eval("Department").ToString())), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildDepartmentTemplate(ByVal templateContainer As Control)
            Dim boundLiteral As DataBoundLiteralControl = BuildDepartmentText()
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(boundLiteral)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildDepartmentItemStyle(ByVal itemStyle As TableItemStyle)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildDepartmentColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildDepartmentTemplate), Nothing)
            column.DataField = "Department"
            column.UniqueName = "Department"
            column.SortExpression = "Department"
            column.HeaderText = "Department"
            column.DataType = GetType(String)
            ' Header and item widths are both fixed at 230 pixels, so the header and its cells
            ' stay the same width.
            column.HeaderStyle.Width = New Unit(230, UnitType.Pixel)
            column.ItemStyle.Width = New Unit(230, UnitType.Pixel)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            BuildDepartmentItemStyle(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildOfficeText() As DataBoundLiteralControl
            ' Same layout as BuildDepartmentText: a newline and three tabs, the Office value, then
            ' a newline and two tabs.
            Dim boundLiteral As New DataBoundLiteralControl(2, 1)
            boundLiteral.TemplateControl = Me
            boundLiteral.SetStaticString(0, vbCrLf & vbTab & vbTab & vbTab)
            boundLiteral.SetStaticString(1, vbCrLf & vbTab & vbTab)
            AddHandler boundLiteral.DataBinding, AddressOf BindOfficeText
            Return boundLiteral
        End Function

        Public Sub BindOfficeText(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim boundLiteral As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            container = CType(boundLiteral.BindingContainer, Telerik.Web.UI.GridItem)
            ' Same rule as Department: empty gives &nbsp;, and anything else is shown
            ' HTML-encoded.
            boundLiteral.SetDataBoundString(0, Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Office").ToString()) = "", "&nbsp;", HttpUtility.HtmlEncode(Me.Eval("Office").ToString())), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildOfficeTemplate(ByVal templateContainer As Control)
            Dim boundLiteral As DataBoundLiteralControl = BuildOfficeText()
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(boundLiteral)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildOfficeItemStyle(ByVal itemStyle As TableItemStyle)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildOfficeColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildOfficeTemplate), Nothing)
            column.DataField = "Office"
            column.UniqueName = "Office"
            column.SortExpression = "Office"
            column.HeaderText = "Office"
            column.DataType = GetType(String)
            column.HeaderStyle.Width = New Unit(230, UnitType.Pixel)
            column.ItemStyle.Width = New Unit(230, UnitType.Pixel)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            BuildOfficeItemStyle(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildLastLoginDateColumn() As Telerik.Web.UI.GridDateTimeColumn
            ' A plain date column with no template. The grid binds LastLoginDate straight into the
            ' cell and treats it as DateTime for sorting.
            Dim column As New Telerik.Web.UI.GridDateTimeColumn()
            column.DataField = "LastLoginDate"
            column.HeaderText = "Last Logged In"
            column.SortExpression = "LastLoginDate"
            column.UniqueName = "LastLoginDate"
            column.DataType = GetType(DateTime)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.Width = New Unit(180, UnitType.Pixel)
            column.HeaderStyle.Width = New Unit(180, UnitType.Pixel)
            ' The filter box is 130 pixels wide in a 180-pixel column, leaving 50 pixels of the
            ' column free. Filtering uses Contains, like the text columns.
            column.FilterControlWidth = New Unit(130, UnitType.Pixel)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildDateCreatedColumn() As Telerik.Web.UI.GridDateTimeColumn
            Dim column As New Telerik.Web.UI.GridDateTimeColumn()
            column.DataField = "DateCreated"
            column.HeaderText = "Date Created"
            column.SortExpression = "DateCreated"
            column.UniqueName = "DateCreated"
            column.DataType = GetType(DateTime)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.Width = New Unit(180, UnitType.Pixel)
            column.HeaderStyle.Width = New Unit(180, UnitType.Pixel)
            column.FilterControlWidth = New Unit(130, UnitType.Pixel)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildUapAcceptedOnColumn() As Telerik.Web.UI.GridDateTimeColumn
            Dim column As New Telerik.Web.UI.GridDateTimeColumn()
            column.DataField = "UAPAcceptedOn"
            column.HeaderText = "UAP Accepted On"
            column.SortExpression = "UAPAcceptedOn"
            column.UniqueName = "UAPAcceptedOn"
            column.DataType = GetType(DateTime)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.Width = New Unit(180, UnitType.Pixel)
            column.HeaderStyle.Width = New Unit(180, UnitType.Pixel)
            column.FilterControlWidth = New Unit(130, UnitType.Pixel)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildEnabledImage() As Image
            Dim icon As New Image()
            icon.TemplateControl = Me
            icon.ApplyStyleSheetSkin(Me)
            icon.ID = "EnabledImage"
            icon.BorderWidth = New Unit(0, UnitType.Pixel)
            CType(icon, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle;")
            AddHandler icon.DataBinding, AddressOf BindEnabledImage
            Return icon
        End Function

        Public Sub BindEnabledImage(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim icon As Image = CType(sender, Image)
            container = CType(icon.BindingContainer, Telerik.Web.UI.GridItem)
            ' Only the string "False" gives no.png. True, and a DBNull whose ToString is empty,
            ' both give yes.png. These paths start with "/", so they are taken from the site root
            ' and not resolved against the application the way "~/" paths are.
            icon.ImageUrl = Convert.ToString(IIf(DataBinder.Eval(container.DataItem, "Enabled").ToString() = "False", "/images/no.png", "/images/yes.png"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildEnabledTemplate(ByVal templateContainer As Control)
            Dim icon As Image = BuildEnabledImage()
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(icon)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildEnabledItemStyle(ByVal itemStyle As TableItemStyle)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildEnabledColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildEnabledTemplate), Nothing)
            column.DataField = "Enabled"
            column.UniqueName = "Enabled"
            column.SortExpression = "Enabled"
            column.HeaderText = "Enabled"
            ' Typed Boolean for sorting, while each cell shows only the yes or no icon chosen in
            ' BindEnabledImage.
            column.DataType = GetType(Boolean)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
            column.HeaderStyle.Width = New Unit(100, UnitType.Pixel)
            BuildEnabledItemStyle(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildExpiresAtImage() As Image
            Dim icon As New Image()
            icon.TemplateControl = Me
            icon.ApplyStyleSheetSkin(Me)
            icon.ID = "ExpiresAtImage"
            icon.BorderWidth = New Unit(0, UnitType.Pixel)
            CType(icon, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle;")
            AddHandler icon.DataBinding, AddressOf BindExpiresAtImage
            Return icon
        End Function

        Public Sub BindExpiresAtImage(ByVal sender As Object, ByVal e As EventArgs)
            Dim container As Telerik.Web.UI.GridItem
            Dim icon As Image = CType(sender, Image)
            container = CType(icon.BindingContainer, Telerik.Web.UI.GridItem)
            ' A non-empty ExpiryType, after encoding, shows expires_at.png. An empty value,
            ' including a DBNull, shows spacer.gif instead.
            icon.ImageUrl = Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "ExpiryType").ToString()) <> "", "~/images/expires_at.png", "~/images/spacer.gif"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildExpiryTemplate(ByVal templateContainer As Control)
            Dim icon As Image
            Dim parser As IParserAccessor = templateContainer
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbTab & vbTab & vbTab))
            icon = BuildExpiresAtImage()
            parser.AddParsedSubObject(icon)
            parser.AddParsedSubObject(New LiteralControl(vbTab & vbTab & vbTab & vbCrLf & vbTab & vbTab))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildExpiryItemStyle(ByVal itemStyle As TableItemStyle)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildExpiryColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildExpiryTemplate), Nothing)
            column.DataField = "ExpiryType"
            column.UniqueName = "ExpiryType"
            column.SortExpression = "ExpiryType"
            column.HeaderText = "Expires"
            column.HeaderTooltip = "At what time will the users account expire"
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Center
            column.HeaderStyle.Width = New Unit(100, UnitType.Pixel)
            ' Filtering is switched off for this column, so no filter box appears under its header
            ' even though the grid allows filtering by column.
            column.AllowFiltering = False
            BuildExpiryItemStyle(column.ItemStyle)
            Return column
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildGridColumns(ByVal columns As Telerik.Web.UI.GridColumnCollection)
            ' Columns appear in the order they are added: Actions, select checkbox, UserID, first
            ' name, surname, site, email, department, office, the three dates, Enabled, then
            ' Expires. All fourteen UniqueName values are distinct.
            Dim actionsColumn As Telerik.Web.UI.GridTemplateColumn = BuildActionsColumn()
            columns.Add(actionsColumn)
            Dim lastLoginColumn, dateCreatedColumn, uapAcceptedColumn As Telerik.Web.UI.GridDateTimeColumn
            Dim enabledColumn, expiryColumn As Telerik.Web.UI.GridTemplateColumn
            Dim selectColumn As Telerik.Web.UI.GridClientSelectColumn = BuildClientSelectColumn()
            columns.Add(selectColumn)
            Dim userIdColumn As Telerik.Web.UI.GridTemplateColumn = BuildUserIdColumn()
            columns.Add(userIdColumn)
            Dim firstNameColumn As Telerik.Web.UI.GridTemplateColumn = BuildFirstNameColumn()
            columns.Add(firstNameColumn)
            Dim surnameColumn As Telerik.Web.UI.GridTemplateColumn = BuildSurnameColumn()
            columns.Add(surnameColumn)
            Dim siteLocationColumn As Telerik.Web.UI.GridTemplateColumn = BuildSiteLocationColumn()
            columns.Add(siteLocationColumn)
            Dim emailColumn As Telerik.Web.UI.GridTemplateColumn = BuildEmailColumn()
            columns.Add(emailColumn)
            Dim departmentColumn As Telerik.Web.UI.GridTemplateColumn = BuildDepartmentColumn()
            columns.Add(departmentColumn)
            Dim officeColumn As Telerik.Web.UI.GridTemplateColumn = BuildOfficeColumn()
            columns.Add(officeColumn)
            lastLoginColumn = BuildLastLoginDateColumn()
            columns.Add(lastLoginColumn)
            dateCreatedColumn = BuildDateCreatedColumn()
            columns.Add(dateCreatedColumn)
            uapAcceptedColumn = BuildUapAcceptedOnColumn()
            columns.Add(uapAcceptedColumn)
            enabledColumn = BuildEnabledColumn()
            columns.Add(enabledColumn)
            expiryColumn = BuildExpiryColumn()
            columns.Add(expiryColumn)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildNestedRelationFields() As Telerik.Web.UI.GridRelationFields
            Dim fields As New Telerik.Web.UI.GridRelationFields()
            ' The relation pairs the master row's UserID with a detail key of the same name. That
            ' name also matches the @UserID parameter in SqlDataSource2's select.
            fields.DetailKeyField = "UserID"
            fields.MasterKeyField = "UserID"
            Return fields
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildNestedRelation(ByVal relation As Telerik.Web.UI.GridTableViewRelation)
            Dim fields As Telerik.Web.UI.GridRelationFields = BuildNestedRelationFields()
            relation.Add(fields)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildNestedViewSettings(ByVal settings As Telerik.Web.UI.GridNestedViewSettings)
            ' This nested-view setting and the repeater inside the nested template both name
            ' SqlDataSource2.
            settings.DataSourceID = "SqlDataSource2"
            BuildNestedRelation(settings.ParentTableRelation)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildMasterTableView(ByVal tableView As Telerik.Web.UI.GridTableView)
            ' A bindable builder with ExtractNestedViewValues as its extractor, so the grid can
            ' read UserID back out of each nested view.
            tableView.NestedViewTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildNestedViewTemplate), New ExtractTemplateValuesMethod(AddressOf ExtractNestedViewValues))
            Dim keyNames(5) As String
            keyNames(0) = "UserID"
            keyNames(1) = "FirstName"
            keyNames(2) = "Surname"
            keyNames(3) = "ExpiryDate"
            keyNames(4) = "ExpiryType"
            keyNames(5) = "Enabled"
            ' DataKeyNames keeps these six fields of each row on the server, keyed by name. That
            ' includes ExpiryDate, which has no column of its own.
            tableView.DataKeyNames = keyNames
            ' A new array is allocated instead of reusing the first, so DataKeyNames and
            ' ClientDataKeyNames do not share one array instance.
            keyNames = New String(5) {}
            keyNames(0) = "UserID"
            keyNames(1) = "FirstName"
            keyNames(2) = "Surname"
            keyNames(3) = "ExpiryDate"
            keyNames(4) = "ExpiryType"
            keyNames(5) = "Enabled"
            ' ClientDataKeyNames exposes the same six values to script in the browser, for each
            ' row.
            tableView.ClientDataKeyNames = keyNames
            ' ServerBind binds nested views on the server rather than loading them through
            ' client-side requests.
            tableView.HierarchyLoadMode = Telerik.Web.UI.GridChildLoadMode.ServerBind
            BuildGridColumns(tableView.Columns)
            BuildNestedViewSettings(tableView.NestedViewSettings)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildGroupingSettings(ByVal settings As Telerik.Web.UI.GridGroupingSettings)
            ' Filter comparisons ignore case, so a filter of "ADMIN" also finds "Admin".
            settings.CaseSensitive = False
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildSelecting(ByVal selecting As Telerik.Web.UI.GridSelecting)
            selecting.AllowRowSelect = True
            ' Row clicks do not select rows; only the checkboxes of the client select column do.
            selecting.UseClientSelectColumnOnly = True
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildResizing(ByVal resizing As Telerik.Web.UI.GridResizing)
            ' Columns can be resized and auto-fitted, but rows cannot. Resizing a column leaves
            ' the grid's total width alone, does not clip cell content, and is applied on release
            ' rather than while dragging.
            resizing.AllowResizeToFit = True
            resizing.AllowColumnResize = True
            resizing.AllowRowResize = False
            resizing.ResizeGridOnColumnResize = False
            resizing.ClipCellContentOnResize = False
            resizing.EnableRealTimeResize = False
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildClientSettings(ByVal settings As Telerik.Web.UI.GridClientSettings)
            settings.AllowColumnsReorder = True
            ' With ReorderColumnsOnClient False, dropping a dragged column goes to the server to
            ' apply the new order. The Reorder method shifts the columns between the old and new
            ' positions instead of swapping two columns.
            settings.ReorderColumnsOnClient = False
            settings.ColumnsReorderMethod = Telerik.Web.UI.GridClientSettings.GridColumnsReorderMethod.Reorder
            settings.EnableRowHoverStyle = True
            BuildSelecting(settings.Selecting)
            BuildResizing(settings.Resizing)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildFilterMenuCollapseAnimation(ByVal animation As Telerik.Web.UI.AnimationSettings)
            ' The filter drop-down closes with OutQuint easing over 200 milliseconds.
            animation.Type = Telerik.Web.UI.AnimationType.OutQuint
            animation.Duration = 200
        End Sub

        <DebuggerNonUserCode()>
        Private Sub BuildFilterMenu(ByVal filterMenu As Telerik.Web.UI.GridFilterMenu)
            filterMenu.Skin = "Metro"
            filterMenu.EnableTheming = True
            BuildFilterMenuCollapseAnimation(filterMenu.CollapseAnimation)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildRadGrid1() As Telerik.Web.UI.RadGrid
            Dim grid As New Telerik.Web.UI.RadGrid()
            ' No DataSourceID is set on the grid. Only the nested view settings and the repeater
            ' inside them name SqlDataSource2.
            RadGrid1 = grid
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "RadGrid1"
            ' Each page starts at 10 rows, the same value as the "Reset to 10 Records" combo item.
            ' The Advanced pager adds page-size and go-to-page inputs.
            grid.AllowPaging = True
            grid.AllowSorting = True
            grid.Skin = "Metro"
            grid.AllowFilteringByColumn = True
            ' With AutoGenerateColumns False, only the fourteen columns from BuildGridColumns
            ' appear.
            grid.AutoGenerateColumns = False
            CType(grid, IAttributeAccessor).SetAttribute("AllowColumnResize", "True")
            grid.ShowStatusBar = True
            ' EnableLinqExpressions False makes the grid build its filter expressions as string
            ' expressions rather than LINQ expressions.
            grid.EnableLinqExpressions = False
            grid.PageSize = 10
            grid.AllowMultiRowSelection = True
            grid.PagerStyle.Mode = Telerik.Web.UI.GridPagerMode.Advanced
            BuildMasterTableView(grid.MasterTableView)
            BuildGroupingSettings(grid.GroupingSettings)
            BuildClientSettings(grid.ClientSettings)
            BuildFilterMenu(grid.FilterMenu)
            Return grid
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildUserIdParameter() As Parameter
            Dim param As New Parameter()
            ' The parameter has a name but no default and no source. Because SqlDataSource's
            ' CancelSelectOnNullParameter defaults to True, a null value skips the select, so a
            ' nested view with no user bound gets no rows.
            param.Name = "UserID"
            Return param
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildSelectParameters(ByVal parameters As ParameterCollection)
            Dim param As Parameter = BuildUserIdParameter()
            parameters.Add(param)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildSqlDataSource2() As SqlDataSource
            Dim source As New SqlDataSource()
            SqlDataSource2 = source
            source.ID = "SqlDataSource2"
            source.ProviderName = "System.Data.SqlClient"
            ' Returns each group the user belongs to, joined through the membership table and
            ' ordered by group name. Description comes back wrapped in parentheses, and
            ' BindSecurityGroupText relies on that when it hides "()".
            source.SelectCommand = "SELECT SecurityGroups.SecurityGroupName, SecurityGroups.ADSecurityGroup, '(' + SecurityGroups.Description + ')' As Description, SecurityGroupsMembership.UserID FROM [SecurityGroups] INNER JOIN [SecurityGroupsMembership] ON SecurityGroups.SecurityGroupID = SecurityGroupsMembership.SecurityGroupID WHERE (SecurityGroupsMembership.UserID = @UserID) ORDER BY SecurityGroupName"
            BuildSelectParameters(source.SelectParameters)
            ' The connection string is looked up by name in the application's connectionStrings
            ' configuration each time this data source is built.
            source.ConnectionString = Convert.ToString(System.Web.Compilation.ConnectionStringsExpressionBuilder.GetConnectionString("PasswordstateConnectionString"), CultureInfo.CurrentCulture)
            Return source
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildAddButton() As LinkButton
            Dim button As New LinkButton()
            AddButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "AddButton"
            button.CssClass = "stLink"
            ' Every action link below the grid sets CausesValidation False, so clicking one never
            ' runs the page's validators.
            button.CausesValidation = False
            button.ToolTip = "Add a user, specifying all details manually"
            Dim parser As IParserAccessor = button
            ' The link text is added as a parsed literal child rather than set through Text, and
            ' the other action links do the same.
            parser.AddParsedSubObject(New LiteralControl("Add"))
            Return button
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildImportADButton() As LinkButton
            Dim button As New LinkButton()
            ImportADButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ImportADButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Import one or more users via Active Directory lookup"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Add From AD"))
            Return button
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildAD_UI1() As HtmlGenericControl
            Dim span As New HtmlGenericControl("span")
            ' The span holds the AD import link and its trailing separator together, so hiding
            ' AD_UI1 removes both and leaves no stray "|" behind.
            AD_UI1 = span
            span.ID = "AD_UI1"
            Dim button As LinkButton
            Dim parser As IParserAccessor = span
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            button = BuildImportADButton()
            parser.AddParsedSubObject(button)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    "))
            Return span
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildImportCSVButton() As LinkButton
            Dim button As New LinkButton()
            ImportCSVButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ImportCSVButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Import one or more users via a csv file"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Import"))
            Return button
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildImportLocalAccountsButton() As LinkButton
            Dim button As New LinkButton()
            ImportLocalAccountsButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ImportLocalAccountsButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Import one or more users via a csv file"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Import Local Accounts"))
            Return button
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildImportLocalAccountsSpan() As HtmlGenericControl
            Dim span As New HtmlGenericControl("span")
            ' Like AD_UI1, the span holds its link and separator together, so the pair can be
            ' hidden as one unit.
            ImportLocalAccountsSpan = span
            span.ID = "ImportLocalAccountsSpan"
            Dim button As LinkButton
            Dim parser As IParserAccessor = span
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            button = BuildImportLocalAccountsButton()
            parser.AddParsedSubObject(button)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    "))
            Return span
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildExportButton() As LinkButton
            Dim button As New LinkButton()
            ExportButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ExportButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Export all accounts to a csv file"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Export"))
            Return button
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildClonePermissionsButton() As LinkButton
            Dim button As New LinkButton()
            ClonePermissionsButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ClonePermissionsButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            button.ToolTip = "Clone permissions from one user to another"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Clone User Permissions"))
            Return button
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildResetUAPButton() As LinkButton
            Dim button As New LinkButton()
            ResetUAPButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ResetUAPButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            ' The link posts back only when ResetUAPsButtonClicked returns true. A false result
            ' stops the postback before it starts.
            button.OnClientClick = "return ResetUAPsButtonClicked();"
            button.ToolTip = "Clicking on this button will reset any User Acceptance Policies 'Accepted' status for all users"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Reset Accepted UAPs For All Users"))
            Return button
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildBuyLicensesButton() As LinkButton
            Dim button As New LinkButton()
            BuyLicensesButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "BuyLicensesButton"
            button.CssClass = "stLink"
            button.CausesValidation = False
            ' The script always ends with "return false", so this link never posts back. Only
            ' BuyMoreLicenses runs, in the browser.
            button.OnClientClick = "BuyMoreLicenses(); return false;"
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Buy More Licenses"))
            Return button
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildBulkPromptItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Process Selected Items..."
            ' The prompt item comes first in the list, with italic text and an empty Value.
            item.Value = ""
            item.Font.Italic = True
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildBulkDeleteItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Delete"
            ' Value equals the displayed text. For the toggle item below, the server therefore
            ' receives the full string "Toggle Status - Enabled or Disabled" as the selected
            ' value.
            item.Value = "Delete"
            item.ImageUrl = "/images/black-Delete-16.png"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildBulkToggleItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Toggle Status - Enabled or Disabled"
            item.Value = "Toggle Status - Enabled or Disabled"
            item.ImageUrl = "/images/black-toggle-16.png"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildBulkActionItems(ByVal items As Telerik.Web.UI.RadComboBoxItemCollection)
            Dim promptItem As Telerik.Web.UI.RadComboBoxItem = BuildBulkPromptItem()
            items.Add(promptItem)
            Dim deleteItem As Telerik.Web.UI.RadComboBoxItem = BuildBulkDeleteItem()
            items.Add(deleteItem)
            Dim toggleItem As Telerik.Web.UI.RadComboBoxItem = BuildBulkToggleItem()
            items.Add(toggleItem)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildBulkActionsCombobox() As Telerik.Web.UI.RadComboBox
            Dim combo As New Telerik.Web.UI.RadComboBox()
            BulkActionsCombobox = combo
            combo.ApplyStyleSheetSkin(Me)
            combo.ID = "BulkActionsCombobox"
            combo.Skin = "Metro"
            combo.Width = New Unit(250, UnitType.Pixel)
            ' AutoPostBack posts back when the selection changes, after BulkActionChanging has run
            ' in the browser with a chance to cancel the change.
            combo.AutoPostBack = True
            combo.OnClientSelectedIndexChanging = "BulkActionChanging"
            BuildBulkActionItems(combo.Items)
            Return combo
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildGridActionsPromptItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Grid Layout Actions..."
            ' Unlike the bulk-actions prompt, this prompt sets no Value at all.
            item.Font.Italic = True
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildSaveLayoutItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Save Grid Layout"
            item.Value = "Save"
            item.ImageUrl = "/images/black-save-16.png"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildTenRecordsItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 10 Records"
            ' Each page-size item carries its row count as its Value: "10", "20", "30", "40" and
            ' "50".
            item.Value = "10"
            item.ImageUrl = "/images/black-bars-10-16.png"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildTwentyRecordsItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 20 Records"
            item.Value = "20"
            item.ImageUrl = "/images/black-bars-20-16.png"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildThirtyRecordsItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 30 Records"
            item.Value = "30"
            item.ImageUrl = "/images/black-bars-30-16.png"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildFortyRecordsItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 40 Records"
            item.Value = "40"
            item.ImageUrl = "/images/black-bars-40-16.png"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildFiftyRecordsItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to 50 Records"
            item.Value = "50"
            item.ImageUrl = "/images/black-bars-50-16.png"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildAllRecordsItem() As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = "Reset to All Records"
            ' The "Reset to All Records" item carries Value "0" rather than a row count.
            item.Value = "0"
            item.ImageUrl = "/images/black-bars-all-16.png"
            Return item
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildGridActionItems(ByVal items As Telerik.Web.UI.RadComboBoxItemCollection)
            Dim promptItem As Telerik.Web.UI.RadComboBoxItem = BuildGridActionsPromptItem()
            items.Add(promptItem)
            Dim saveItem As Telerik.Web.UI.RadComboBoxItem = BuildSaveLayoutItem()
            items.Add(saveItem)
            Dim tenItem As Telerik.Web.UI.RadComboBoxItem = BuildTenRecordsItem()
            items.Add(tenItem)
            Dim twentyItem As Telerik.Web.UI.RadComboBoxItem = BuildTwentyRecordsItem()
            items.Add(twentyItem)
            Dim thirtyItem As Telerik.Web.UI.RadComboBoxItem = BuildThirtyRecordsItem()
            items.Add(thirtyItem)
            Dim fortyItem As Telerik.Web.UI.RadComboBoxItem = BuildFortyRecordsItem()
            items.Add(fortyItem)
            Dim fiftyItem As Telerik.Web.UI.RadComboBoxItem = BuildFiftyRecordsItem()
            items.Add(fiftyItem)
            Dim allItem As Telerik.Web.UI.RadComboBoxItem = BuildAllRecordsItem()
            items.Add(allItem)
        End Sub

        <DebuggerNonUserCode()>
        Private Function BuildGridActionsComboBox() As Telerik.Web.UI.RadComboBox
            Dim combo As New Telerik.Web.UI.RadComboBox()
            GridActionsComboBox = combo
            combo.ApplyStyleSheetSkin(Me)
            combo.ID = "GridActionsComboBox"
            combo.Skin = "Metro"
            combo.Width = New Unit(160, UnitType.Pixel)
            combo.OnClientSelectedIndexChanging = "GridActionsIndexChanging"
            combo.AutoPostBack = True
            BuildGridActionItems(combo.Items)
            Return combo
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildGridActions() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            GridActions = div
            div.ID = "GridActions"
            ' The inline display keeps this combo on the same line as the bulk-actions combo
            ' before it.
            CType(div, IAttributeAccessor).SetAttribute("style", "display:inline;")
            Dim combo As Telerik.Web.UI.RadComboBox
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            combo = BuildGridActionsComboBox()
            parser.AddParsedSubObject(combo)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return div
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildMainPanel() As Telerik.Web.UI.RadAjaxPanel
            ' The ajax panel wraps the whole page body, so postbacks from controls inside it run
            ' as ajax requests that re-render the panel's content.
            Dim panel As New Telerik.Web.UI.RadAjaxPanel()
            MainPanel = panel
            panel.ApplyStyleSheetSkin(Me)
            panel.ID = "MainPanel"
            Dim titleImage As Image
            Dim importCsv As LinkButton
            Dim localAccountsSpan As HtmlGenericControl
            Dim export, clonePermissions, resetUap, buyLicenses As LinkButton
            Dim bulkActions As Telerik.Web.UI.RadComboBox
            Dim gridActionsDiv As HtmlGenericControl
            Dim totalImage As Image
            Dim totalLabel As Label
            Dim availableImage As Image
            Dim availableLabel As Label
            Dim grid As Telerik.Web.UI.RadGrid
            Dim source As SqlDataSource
            Dim add As LinkButton
            Dim adSpan As HtmlGenericControl
            Dim parser As IParserAccessor
            ' The panel is sized at 100 percent in both width and height.
            panel.Width = New Unit(100, UnitType.Percentage)
            panel.Height = New Unit(100, UnitType.Percentage)
            panel.CssClass = "mainPanel"
            parser = panel
            ' Opens innerPageContainer, paddingContainer and the title div. The title div closes
            ' in the next literal; the other two close in the last literal of this method.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf & "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf & "         <div class=""title"">"))
            titleImage = BuildImage2()
            parser.AddParsedSubObject(titleImage)
            ' Closes the title, writes the underline and the intro text, and opens the
            ' license-count div, which closes in the literal added after AvailableLicenseCount.
            parser.AddParsedSubObject(New LiteralControl("&nbsp;User Accounts</div> " & vbCrLf & "    <div class=""line"" style=""width: 160px;""></div> " & vbCrLf & "    Listed below are all users who have been granted access to Passwordstate." & vbCrLf & "    <br /><br />" & vbCrLf & "    <div style=""padding-bottom: 5px;"">" & vbCrLf & "        "))
            totalImage = BuildImage1()
            parser.AddParsedSubObject(totalImage)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;Total License Count: "))
            totalLabel = BuildTotalLicenseCount()
            parser.AddParsedSubObject(totalLabel)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;&nbsp;&nbsp;&nbsp;" & vbCrLf & "        "))
            availableImage = BuildImage3()
            parser.AddParsedSubObject(availableImage)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;Available License Count: "))
            availableLabel = BuildAvailableLicenseCount()
            parser.AddParsedSubObject(availableLabel)
            parser.AddParsedSubObject(New LiteralControl("            " & vbCrLf & "    </div>" & vbCrLf & "     "))
            grid = BuildRadGrid1()
            ' The data source goes right after the grid. A SqlDataSource renders no markup of its
            ' own, so its position changes nothing in the output.
            parser.AddParsedSubObject(grid)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            source = BuildSqlDataSource2()
            parser.AddParsedSubObject(source)
            ' The action links follow the grid. Each "&nbsp;|&nbsp;" separator is its own literal,
            ' except inside AD_UI1 and ImportLocalAccountsSpan, where the separator sits inside
            ' the span.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div style=""margin-top: 8px;"">" & vbCrLf & "    "))
            add = BuildAddButton()
            parser.AddParsedSubObject(add)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    "))
            adSpan = BuildAD_UI1()
            parser.AddParsedSubObject(adSpan)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            importCsv = BuildImportCSVButton()
            parser.AddParsedSubObject(importCsv)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    "))
            localAccountsSpan = BuildImportLocalAccountsSpan()
            parser.AddParsedSubObject(localAccountsSpan)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            export = BuildExportButton()
            parser.AddParsedSubObject(export)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    "))
            clonePermissions = BuildClonePermissionsButton()
            parser.AddParsedSubObject(clonePermissions)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    "))
            resetUap = BuildResetUAPButton()
            parser.AddParsedSubObject(resetUap)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    "))
            buyLicenses = BuildBuyLicensesButton()
            parser.AddParsedSubObject(buyLicenses)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            bulkActions = BuildBulkActionsCombobox()
            parser.AddParsedSubObject(bulkActions)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "         "))
            gridActionsDiv = BuildGridActions()
            parser.AddParsedSubObject(gridActionsDiv)
            ' Closes, in order, the margin-top div opened before the action links,
            ' paddingContainer, and innerPageContainer.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "</div>" & vbCrLf & "            </div>" & vbCrLf & "        "))
            Return panel
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildCheckBox1() As CheckBox
            Dim box As New CheckBox()
            CheckBox1 = box
            box.ApplyStyleSheetSkin(Me)
            box.ID = "CheckBox1"
            Return box
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildUserID() As HtmlInputHidden
            ' UserID and ReturnResetsOnly are hidden inputs. Their values travel between browser
            ' script and the server on each postback and are read on the server through the
            ' inherited fields.
            Dim hidden As New HtmlInputHidden()
            UserID = hidden
            hidden.ID = "UserID"
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            Return hidden
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildReturnResetsOnly() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            ReturnResetsOnly = hidden
            hidden.ID = "ReturnResetsOnly"
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            Return hidden
        End Function

        <DebuggerNonUserCode()>
        Private Function BuildForm1() As HtmlForm
            Dim pageForm As New HtmlForm()
            form1 = pageForm
            pageForm.ID = "form1"
            Dim scriptManager As Telerik.Web.UI.RadScriptManager
            Dim manager As Telerik.Web.UI.RadAjaxManager
            Dim panel As Telerik.Web.UI.RadAjaxPanel
            Dim box As CheckBox
            Dim userIdField, returnResetsField As HtmlInputHidden
            Dim parser As IParserAccessor = pageForm
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            ' RadScriptManager1 is the first control in the form, ahead of the ajax manager and
            ' the panel, because the ajax controls need the script manager to come before them on
            ' the page.
            scriptManager = BuildRadScriptManager1()
            parser.AddParsedSubObject(scriptManager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            manager = BuildRadAjaxManager1()
            parser.AddParsedSubObject(manager)
            ' Opens outerPageContainer, which the last literal of this method closes after the
            ' checkbox and the hidden inputs.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & " <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "        "))
            panel = BuildMainPanel()
            parser.AddParsedSubObject(panel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "     <!-- HiddenPasswordField is assigned a value whenever a user hovers the mouse over 'div class=""multiple""', and AddAuditLink is used to add an Audit record to the database when the user clicks on the clipboard graphic -->" & vbCrLf & "     "))
            box = BuildCheckBox1()
            parser.AddParsedSubObject(box)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "     "))
            userIdField = BuildUserID()
            parser.AddParsedSubObject(userIdField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "     "))
            returnResetsField = BuildReturnResetsOnly()
            parser.AddParsedSubObject(returnResetsField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <!-- popupmessage is used to display a message from the bottom of the screen informing the user of certain progress to their actions -->" & vbCrLf & "        " & vbCrLf & "    </div>" & vbCrLf & "    "))
            Return pageForm
        End Function

        <DebuggerNonUserCode()>
        Private Sub BuildControlTree(ByVal target As admin_users_default_aspx)
            ' Always forces view state for this page to be encrypted on every request, not only
            ' when a control asks for it.
            target.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            ' Culture is initialized before any control is created, so culture-sensitive work
            ' during the build uses the request's culture.
            InitializeCulture()
            Dim head As HtmlHead
            Dim pageForm As HtmlForm
            Dim parser As IParserAccessor = target
            ' The top-level markup wraps the two built controls: doctype and <html>, then the
            ' head, then <body>, then the form, then the closing tags.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            head = BuildHead1()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            pageForm = BuildForm1()
            parser.AddParsedSubObject(pageForm)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>"))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            ' Base setup runs first. The resource pointer must be set before any
            ' WriteUTF8ResourceString call, and the tree built here is the one every later stage
            ' of the page lifecycle works on.
            MyBase.FrameworkInitialize()
            ' Points the page at the shared resource from offset 0, the origin that the offsets in
            ' both code-block render methods count from.
            Me.SetStringResourcePointer(stringResource, 0)
            BuildControlTree(Me)
            AddWrappedFileDependencies(wrappedFileDependencies)
            ' ValidateInput turns on request validation. Form, query string and cookie values are
            ' then checked for potentially dangerous markup when they are first read, and a
            ' failing value raises HttpRequestValidationException.
            Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' A constant, so every instance reports the same value. The framework uses this hash
            ' of the page type when it checks the page's view state.
            Return 86317242
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            ' Passes the request to the base page, which runs the full page lifecycle, including
            ' FrameworkInitialize and the control-tree build.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
