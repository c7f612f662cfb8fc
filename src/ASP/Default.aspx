<%@ Page Language="VB" AutoEventWireup="false" CodeFile="default.aspx.vb" Inherits="admin_users_default" ViewStateEncryptionMode="Always" %>
<%@ Import Namespace="System.Web.Configuration" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server" id="Head1">

    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <link href="~/App_Themes/Menu.Metro.css" rel="stylesheet" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-1.9.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8000.min.js"></script>
    
    <title></title>
    
    <asp:Literal runat="server" ID="litHead" />

    <telerik:RadCodeBlock runat="server">
    
        <style type="text/css">
        .RadGrid_Metro .rgGroupPanel table td
        {
            border-color: #c7c7c7;
            color: #c6c6c6;
        }
        .rdGridExportExcel th.rgHeader.GridHeader
        {
            background: url("<%=Telerik.Web.SkinRegistrar.GetWebResourceUrl(Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png") %>") repeat-x scroll 0 -5243px transparent !important;
        }
        </style>

    </telerik:RadCodeBlock>

   <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">

        <script type="text/javascript">

            var ajaxManagerId = "<%= RadAjaxManager1.ClientID %>";

            function pageLoad() {
            }

            function pageLoading() {
            }

            function pageLoaded() {
            }

            function grid_DataBound() {

                $('head').append("<link rel='stylesheet' href='Default.aspx.ph.css' type='text/css' media='screen' />");

            }
        </script>

     </telerik:RadCodeBlock>    
</head>
<body>
    <form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeout="3600" />
    <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600" ClientEvents-OnRequestStart="onRequestStart">
        <AjaxSettings>
            <telerik:AjaxSetting AjaxControlID="RadAjaxManager1" >
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="TotalLicenseCount" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="AvailableLicenseCount" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
            <telerik:AjaxSetting AjaxControlID="RadGrid1">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                    <telerik:AjaxUpdatedControl ControlID="TotalLicenseCount" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="AvailableLicenseCount" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
            <telerik:AjaxSetting AjaxControlID="ExportButton" >
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>
        </AjaxSettings>
    </telerik:RadAjaxManager>

 <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel ID="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
            <div id="paddingContainer" class="paddingContainer">
         <div class="title"><asp:Image runat="server" ID="Image2" ImageUrl="~/images/black-user-accounts-16.png" ImageAlign="Baseline"  />&nbsp;User Accounts</div> 
    <div class="line" style="width: 160px;"></div> 
    Listed below are all users who have been granted access to Passwordstate.
    <br /><br />
    <div style="padding-bottom: 5px;">
        <asp:Image runat="server" ID="Image1" ImageUrl="~/images/red-info-16.png" ImageAlign="AbsMiddle"  />&nbsp;Total License Count: <asp:Label runat="server" ID="TotalLicenseCount" Text="" Font-Bold="true" />&nbsp;&nbsp;&nbsp;&nbsp;
        <asp:Image runat="server" ID="Image3" ImageUrl="~/images/red-info-16.png" ImageAlign="AbsMiddle"  />&nbsp;Available License Count: <asp:Label runat="server" ID="AvailableLicenseCount" Text="" Font-Bold="true" />            
    </div>
     <telerik:RadGrid ID="RadGrid1" runat="server" AllowPaging="True" AllowSorting="True" Skin="Metro" 
        AllowFilteringByColumn="True" AutoGenerateColumns="False" AllowColumnResize="True" ShowStatusBar="true" EnableLinqExpressions="False" PageSize="10"
        AllowMultiRowSelection="True">
          <PagerStyle Mode="Advanced" />
     <MasterTableView DataKeyNames="UserID,FirstName,Surname,ExpiryDate,ExpiryType,Enabled" ClientDataKeyNames="UserID,FirstName,Surname,ExpiryDate,ExpiryType,Enabled" HierarchyLoadMode="ServerBind">
            <NestedViewTemplate>
        <!-- Don't need to see the following label - it's just there so we can test in the RadGrid1_PreRender method if we need to hide the expansion arrow image if there are no records -->
        <asp:Label runat="server" ID="Label1" visible="false" Text='<%# Eval("UserID") %>' />
        
        <asp:Repeater runat="server" ID="Repeater1" DataSourceID="SqlDataSource2">
                    <ItemTemplate>
             
                 <div style="padding-left: 125px; padding-bottom: 5px;">
                     <asp:Image runat="server" ID="SecurityGroupImage" ImageUrl='<%# IIf(DataBinder.Eval(Container.DataItem, "ADSecurityGroup") = "1", "~/images/securitygroups.png", "~/images/securitygroupslocal.png") %>' BorderWidth="0" alt='<%# IIf(DataBinder.Eval(Container.DataItem, "ADSecurityGroup") = "1", "Active Directory Security Group", "Local Security Group")%>' style="vertical-align: middle; width: 12px; height: 12px;" />
                     <%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "SecurityGroupName")) %>
                     <%# IIf(HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Description")) <> "()", HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Description")), "") %>
                     <br />
                </div>

          </ItemTemplate>
        </asp:Repeater>
    </NestedViewTemplate>
        <NestedViewSettings DataSourceID="SqlDataSource2">
            <ParentTableRelation>
                <telerik:GridRelationFields DetailKeyField="UserID" MasterKeyField="UserID" />
            </ParentTableRelation>
        </NestedViewSettings>
        <Columns>
             <telerik:GridTemplateColumn 
                    UniqueName="ActionsColumn" 
                    HeaderText="Actions" 
                    AllowFiltering="false" 
                    HeaderStyle-HorizontalAlign="Center" 
                    ItemStyle-HorizontalAlign="Left"
                    ItemStyle-Width="60">
                <ItemTemplate>
        <telerik:RadMenu ID="RadMenu1" runat="server" Skin="Metro" style="padding-left: 15px; z-index: 10;" OnClientItemClicking="onGridMenuClicked"
                BorderColor="transparent" BackColor="Transparent" ForeColor="Transparent" ClickToOpen="True" ExpandAnimation-Duration="1" CollapseAnimation-Duration="1" OnItemClick="RadMenu1_ItemClick">
            <Items>
                <telerik:RadMenuItem GroupSettings-OffsetY="2" GroupSettings-OffsetX="1" PostBack="false" style="height:18px; margin-top: -2px; cursor: pointer;" ImageUrl="~/images/action3.png" HoveredImageUrl="~/images/action3_hover.png" ExpandedImageUrl="~/images/action3_expanded.png">
                    <Items>
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Add to Local Security Groups" ImageUrl="~/images/black-membership-16.png" style="cursor: pointer;" />
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Delete" ImageUrl="~/images/black-delete-16.png" style="cursor: pointer;" />
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Impersonate Users Account" ImageUrl="~/images/black-impersonate-user-16.png" style="cursor: pointer;" />
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Resend Welcome Email" ImageUrl="~/images/black-email-templates-16.png" style="cursor: pointer;" />
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Reset Any Accepted UAPs For User" ImageUrl="~/images/black-undo-16.png" style="cursor: pointer;" />
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Set Expiry Date" ImageUrl="~/images/black-history-16.png" style="cursor: pointer;" />
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Toggle Status - Enabled or Disabled" ImageUrl="~/images/black-toggle-16.png" style="cursor: pointer;" />
                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="View Email Notifications" ImageUrl="~/images/black-email-templates-16.png" style="cursor: pointer;" />
                    </Items>
                </telerik:RadMenuItem>
            </Items>
           </telerik:RadMenu>
                    </ItemTemplate>
             </telerik:GridTemplateColumn>

            <telerik:GridClientSelectColumn UniqueName="ClientSelectColumn" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="30" ItemStyle-Width="30" />
           
            <telerik:GridTemplateColumn UniqueName="UserID" DataField="UserID" SortExpression="UserID" HeaderText="UserID" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains">
                <ItemTemplate>
            <asp:LinkButton runat="server" id="LinkButton1" cssclass="GridHyperlink" CommandArgument='<%# HttpUtility.HtmlEncode(Eval("UserID").ToString) %>' CommandName="EditUser"><%# HttpUtility.HtmlEncode(Eval("UserID")) %></asp:LinkButton>
            </ItemTemplate>
            </telerik:GridTemplateColumn>

            <telerik:GridTemplateColumn DataField="FirstName" UniqueName="FirstName" SortExpression="FirstName" HeaderText="First Name" DataType="System.String" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains">
                <ItemTemplate><%# HttpUtility.HtmlEncode(Eval("FirstName").ToString) %></ItemTemplate>
                <ItemStyle />
            </telerik:GridTemplateColumn>

            <telerik:GridTemplateColumn DataField="Surname" UniqueName="Surname" SortExpression="Surname" HeaderText="Surname" DataType="System.String" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains">
                <ItemTemplate><%# HttpUtility.HtmlEncode(Eval("Surname").ToString) %></ItemTemplate>
                <ItemStyle />
            </telerik:GridTemplateColumn>

            <telerik:GridTemplateColumn DataField="SiteLocation" UniqueName="SiteLocation" SortExpression="SiteLocation" HeaderText="Site Location" DataType="System.String" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains">
                <ItemTemplate><%# HttpUtility.HtmlEncode(Eval("SiteLocation").ToString) %></ItemTemplate>
                <ItemStyle />
            </telerik:GridTemplateColumn>

            <telerik:GridTemplateColumn UniqueName="EmailAddress" DataField="EmailAddress" SortExpression="EmailAddress" HeaderText="Email" DataType="System.String" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains">
                <ItemTemplate>
             <a href="mailto:<%# HttpUtility.HtmlEncode(Eval("EmailAddress").ToString) %>;" onmouseover="status=''; return true;" class="GridHyperlink"><%# HttpUtility.HtmlEncode(Eval("EmailAddress").ToString) %></a>
            </ItemTemplate>
            </telerik:GridTemplateColumn>

            <telerik:GridTemplateColumn DataField="Department" UniqueName="Department" SortExpression="Department" HeaderText="Department" DataType="System.String" HeaderStyle-Width="230" ItemStyle-Width="230" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains">
                <ItemTemplate>
			<%# IIf(HttpUtility.HtmlEncode( DataBinder.Eval(Container.DataItem, "Department").ToString) = "", "&nbsp;", HttpUtility.HtmlEncode(Eval("Department").ToString)) %>
		</ItemTemplate>
                <ItemStyle />
            </telerik:GridTemplateColumn>
            <telerik:GridTemplateColumn DataField="Office" UniqueName="Office" SortExpression="Office" HeaderText="Office" DataType="System.String" HeaderStyle-Width="230" ItemStyle-Width="230" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains">
                <ItemTemplate>
			<%# IIf(HttpUtility.HtmlEncode( DataBinder.Eval(Container.DataItem, "Office").ToString) = "", "&nbsp;", HttpUtility.HtmlEncode(Eval("Office").ToString)) %>
		</ItemTemplate>
                <ItemStyle />
            </telerik:GridTemplateColumn>

           <telerik:GridDateTimeColumn DataField="LastLoginDate" HeaderText="Last Logged In" SortExpression="LastLoginDate" UniqueName="LastLoginDate" DataType="System.DateTime" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="180" HeaderStyle-Width="180" FilterControlWidth="130" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains" />
           <telerik:GridDateTimeColumn DataField="DateCreated" HeaderText="Date Created" SortExpression="DateCreated" UniqueName="DateCreated" DataType="System.DateTime" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="180" HeaderStyle-Width="180" FilterControlWidth="130" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains" />
           <telerik:GridDateTimeColumn DataField="UAPAcceptedOn" HeaderText="UAP Accepted On" SortExpression="UAPAcceptedOn" UniqueName="UAPAcceptedOn" DataType="System.DateTime" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left" ItemStyle-Width="180" HeaderStyle-Width="180" FilterControlWidth="130" AutoPostBackOnFilter="true" CurrentFilterFunction="Contains" />
            
            <telerik:GridTemplateColumn DataField="Enabled" UniqueName="Enabled" SortExpression="Enabled" HeaderText="Enabled" DataType="System.Boolean" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="100">
                <ItemTemplate><asp:Image runat="server" ID="EnabledImage" BorderWidth="0" Style="vertical-align: middle;" ImageUrl='<%# IIf(DataBinder.Eval(Container.DataItem, "Enabled").ToString() = "False", "/images/no.png", "/images/yes.png") %>' />
        </ItemTemplate>
                <ItemStyle />
            </telerik:GridTemplateColumn>

             <telerik:GridTemplateColumn DataField="ExpiryType" UniqueName="ExpiryType" SortExpression="ExpiryType" HeaderText="Expires" HeaderTooltip="At what time will the users account expire" DataType="System.String" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="100" AllowFiltering="false">
                <ItemTemplate>
			<asp:Image runat="server" ID="ExpiresAtImage" BorderWidth="0" Style="vertical-align: middle;" ImageUrl='<%# IIf(HttpUtility.HtmlEncode( DataBinder.Eval(Container.DataItem, "ExpiryType").ToString)  <> "", "~/images/expires_at.png", "~/images/spacer.gif") %>' />			
		</ItemTemplate>
                <ItemStyle />
            </telerik:GridTemplateColumn>

        </Columns>

        </MasterTableView>
            <GroupingSettings CaseSensitive="false" />
            <ClientSettings allowcolumnsreorder="True" reordercolumnsonclient="False" columnsreordermethod="Reorder" enablerowhoverstyle="true">
            <Selecting AllowRowSelect="true" UseClientSelectColumnOnly="true"  />
                <Resizing AllowResizeToFit="True" AllowColumnResize="True" AllowRowResize="False" ResizeGridOnColumnResize="False" ClipCellContentOnResize="False" EnableRealTimeResize="False"></Resizing>
           </ClientSettings>
       <FilterMenu Skin="Metro" EnableTheming="True">
        <CollapseAnimation Type="OutQuint" Duration="200"></CollapseAnimation>
        </FilterMenu>
    </telerik:RadGrid>
<asp:SqlDataSource ID="SqlDataSource2" runat="server" ProviderName="System.Data.SqlClient" ConnectionString="<%$ ConnectionStrings:PasswordstateConnectionString %>" SelectCommand="SELECT SecurityGroups.SecurityGroupName, SecurityGroups.ADSecurityGroup, '(' + SecurityGroups.Description + ')' As Description, SecurityGroupsMembership.UserID FROM [SecurityGroups] INNER JOIN [SecurityGroupsMembership] ON SecurityGroups.SecurityGroupID = SecurityGroupsMembership.SecurityGroupID WHERE (SecurityGroupsMembership.UserID = @UserID) ORDER BY SecurityGroupName">
        <SelectParameters>
            <asp:Parameter Name="UserID" />
        </SelectParameters>
    </asp:SqlDataSource>
    <div style="margin-top: 8px;">
    <asp:LinkButton runat="server" ID="AddButton" cssclass="stLink" Text="Add" CausesValidation="false" ToolTip="Add a user, specifying all details manually" />&nbsp;|&nbsp;
    <span runat="server" ID="AD_UI1">
        <asp:LinkButton runat="server" ID="ImportADButton" cssclass="stLink" Text="Add From AD" CausesValidation="false" ToolTip="Import one or more users via Active Directory lookup" />&nbsp;|&nbsp;
    </span>
    <asp:LinkButton runat="server" ID="ImportCSVButton" cssclass="stLink" Text="Import" CausesValidation="false" ToolTip="Import one or more users via a csv file" />&nbsp;|&nbsp;
    <span runat="server" ID="ImportLocalAccountsSpan">
        <asp:LinkButton runat="server" ID="ImportLocalAccountsButton" cssclass="stLink" Text="Import Local Accounts" CausesValidation="false" ToolTip="Import one or more users via a csv file" />&nbsp;|&nbsp;
    </span>
    <asp:LinkButton runat="server" ID="ExportButton" cssclass="stLink" Text="Export" CausesValidation="false" ToolTip="Export all accounts to a csv file" />&nbsp;|&nbsp;
    <asp:LinkButton runat="server" ID="ClonePermissionsButton" cssclass="stLink" Text="Clone User Permissions" CausesValidation="false" ToolTip="Clone permissions from one user to another" />&nbsp;|&nbsp;
    <asp:LinkButton runat="server" ID="ResetUAPButton" cssclass="stLink" Text="Reset Accepted UAPs For All Users" CausesValidation="false" OnClientClick="return ResetUAPsButtonClicked();" ToolTip="Clicking on this button will reset any User Acceptance Policies 'Accepted' status for all users" />&nbsp;|&nbsp;
    <asp:LinkButton runat="server" ID="BuyLicensesButton" cssclass="stLink" Text="Buy More Licenses" CausesValidation="false" OnClientClick="BuyMoreLicenses(); return false;" />
    <telerik:RadComboBox ID="BulkActionsCombobox" runat="server" Skin="Metro" Width="250" AutoPostBack="True" OnClientSelectedIndexChanging="BulkActionChanging">
        <Items>
            <telerik:RadComboBoxItem runat="server" Text="Process Selected Items..." Value="" Font-Italic="true" />
            <telerik:RadComboBoxItem runat="server" Text="Delete" Value="Delete" ImageUrl="/images/black-Delete-16.png" />
            <telerik:RadComboBoxItem runat="server" Text="Toggle Status - Enabled or Disabled" Value="Toggle Status - Enabled or Disabled" ImageUrl="/images/black-toggle-16.png" />
        </Items>
    </telerik:RadComboBox>
         <div id="GridActions" runat="server" style="display:inline;">
        <telerik:RadComboBox ID="GridActionsComboBox" runat="server" Skin="Metro" Width="160" OnClientSelectedIndexChanging="GridActionsIndexChanging" AutoPostBack="True">
            <Items>
                <telerik:RadComboBoxItem runat="server" Text="Grid Layout Actions..." Font-Italic="true" />
                <telerik:RadComboBoxItem runat="server" Text="Save Grid Layout" Value="Save" ImageUrl="/images/black-save-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 10 Records" Value="10" ImageUrl="/images/black-bars-10-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 20 Records" Value="20" ImageUrl="/images/black-bars-20-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 30 Records" Value="30" ImageUrl="/images/black-bars-30-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 40 Records" Value="40" ImageUrl="/images/black-bars-40-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to 50 Records" Value="50" ImageUrl="/images/black-bars-50-16.png" />
                <telerik:RadComboBoxItem runat="server" Text="Reset to All Records" Value="0" ImageUrl="/images/black-bars-all-16.png" />
            </Items>
        </telerik:RadComboBox>
    </div>
    </div>
</div>
            </div>
        </telerik:RadAjaxPanel>
     <!-- HiddenPasswordField is assigned a value whenever a user hovers the mouse over 'div class="multiple"', and AddAuditLink is used to add an Audit record to the database when the user clicks on the clipboard graphic -->
     <asp:CheckBox runat="server" ID="CheckBox1" />
     <input runat="server" id="UserID" type="hidden" />
     <input runat="server" id="ReturnResetsOnly" type="hidden" />
        <!-- popupmessage is used to display a message from the bottom of the screen informing the user of certain progress to their actions -->
        
    </div>
    </form>
</body>
</html>
