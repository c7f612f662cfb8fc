' Runs the administration page that lists user accounts in a Telerik RadGrid and acts on them
' through per-row context menus, bulk actions, imports, a CSV export and license counts. On the
' first request, Page_Load checks the session and the security-admin role, then hides or disables
' controls under forms-based authentication or on a passive node. NeedDataSource fills the grid,
' sets date formats from the session culture and refreshes the license labels. ItemDataBound packs
' each row's keys into one delimited string stored on every context-menu item, and
' RadMenu1_ItemClick splits that string back apart to act on the chosen user. Session state
' carries the target user (ForUserID and related keys) to the pages this one redirects to, and it
' also carries the acting administrator's identity, which impersonation later replaces.
Imports System.IO
Imports System.Data.OleDb
Imports Telerik.Web.UI
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Configuration
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.WebControl
Imports System.DirectoryServices.ActiveDirectory
Imports System.Globalization
Imports Passwordstate

''' <summary>
''' Implements IRequiresSessionState, so every handler here can read and write
''' HttpContext.Current.Session, including the Shared license query, which has no page instance to
''' work through.
''' </summary>
Public Class admin_users_default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Control fields bound to the markup by ID; WithEvents lets the Handles clauses below attach
    ''' to their events.
    ''' </summary>
    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Filled by UpdateLicenseCount from Session("TotalLicenseCount") on every grid data request,
    ''' not only on first load.
    ''' </summary>
    Protected WithEvents TotalLicenseCount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Image3 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents AvailableLicenseCount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid
    Protected WithEvents SqlDataSource2 As Global.System.Web.UI.WebControls.SqlDataSource
    Protected WithEvents AddButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ImportADButton As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Container for the Active Directory import link; Page_Load hides it under forms-based
    ''' authentication.
    ''' </summary>
    Protected WithEvents AD_UI1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ImportCSVButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ImportLocalAccountsButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ImportLocalAccountsSpan As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ExportButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ClonePermissionsButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ResetUAPButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents BuyLicensesButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents BulkActionsCombobox As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents GridActionsComboBox As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents GridActions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents CheckBox1 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents UserID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ReturnResetsOnly As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Typed accessor that casts the request's profile to DefaultProfile.
    ''' </summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Typed accessor that casts the running application instance to the site's global_asax class.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' All setup runs only on the initial request; postbacks skip the session, role and license
    ''' checks below.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = System.Environment.NewLine & Common.ReturnCSSStyling()
            ' Restores the saved grid layout under the "UserAccounts" key for the current screen
            ' resolution; GridActionsComboBox_SelectedIndexChanged saves under the same key pair,
            ' so the two must stay in step.
            GridSetting.LoadGridSettings("UserAccounts", Session("ScreenResolution"), RadGrid1)

            ' Redirect with endResponse True ends the request, so nothing below runs for a user
            ' without the "PS User Accounts" security-admin role.
            If Not SecurityAdmin.QueryIfSecurityAdminRole("PS User Accounts") Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            ' Under forms-based authentication, the Active Directory import area and the
            ' local-account import link are both hidden.
            If HttpContext.Current.Session("FormsBasedAuthentication") = True Then
                AD_UI1.Visible = False
                ImportLocalAccountsSpan.Visible = False
            End If

            ' Must run before the next check, because it writes the Session("TotalLicenseCount")
            ' value that the check reads.
            QueryAvailableLicenses()

            ' Compared as a string because QueryAvailableLicenses stores the column with ToString;
            ' for example, a NoLicenses value of 0 becomes "0" and the buy-licenses link is
            ' hidden.
            If Session("TotalLicenseCount") = "0" Then
                BuyLicensesButton.Visible = False
            End If

            ' On a passive node every change-making control is turned off; clearing OnClientClick
            ' stops the client-side handler from firing, and the CSS class gives the disabled
            ' look. ItemDataBound applies the matching per-row menu restrictions.
            If Session("PassiveNode") = True Then

                GridActionsComboBox.Enabled = False
                BulkActionsCombobox.Enabled = False
                AddButton.Enabled = False
                AddButton.OnClientClick = Nothing
                AddButton.CssClass = "stLink_Disabled"
                ImportADButton.Enabled = False
                ImportADButton.OnClientClick = Nothing
                ImportADButton.CssClass = "stLink_Disabled"
                ImportLocalAccountsButton.Enabled = False
                ImportLocalAccountsButton.OnClientClick = Nothing
                ImportLocalAccountsButton.CssClass = "stLink_Disabled"
                ClonePermissionsButton.Enabled = False
                ClonePermissionsButton.OnClientClick = Nothing
                ClonePermissionsButton.CssClass = "stLink_Disabled"
                ResetUAPButton.Enabled = False
                ResetUAPButton.OnClientClick = Nothing
                ResetUAPButton.CssClass = "stLink_Disabled"
                ImportCSVButton.Enabled = False
                ImportCSVButton.OnClientClick = Nothing
                ImportCSVButton.CssClass = "stLink_Disabled"

            End If

        End If

    End Sub

    ''' <summary>
    ''' Shared, so it reaches the session through HttpContext.Current; it reads the license total
    ''' for 'Client Access Licenses' and stores it in Session("TotalLicenseCount"). If no row
    ''' matches, or an error is logged, the session value is left as it was before the call.
    ''' </summary>
    Public Shared Sub QueryAvailableLicenses()


        Dim ErrorRedirectString As String = ""
        Dim ErrorLogString As String = ""
        Dim SQLQuery As String = ""
        
        'We need to execute an SQL statement
        Dim objConnection As OleDbConnection = Nothing
        'We need to define an SQL command object
        Dim objOleDbCommand As OleDbCommand = Nothing
        'Will contain data returned by the SQL Statement
        Dim objDataReader As OleDbDataReader = Nothing

        Try

            ' The OLE DB provider name is prepended to the configured connection string, so that
            ' configuration entry is expected to hold only the remaining keys, without its own
            ' Provider setting.
            objConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
            'Open the database connection
            objConnection.Open()

            SQLQuery = "SELECT NoLicenses "
            SQLQuery += "FROM Licenses "
            SQLQuery += "WHERE (LicenseType = 'Client Access Licenses')"

            objOleDbCommand = New OleDbCommand(SQLQuery, objConnection)
            objDataReader = objOleDbCommand.ExecuteReader()

            If objDataReader.HasRows = True Then

                Do While objDataReader.Read()
                    ' Each row overwrites the same session key, so if several rows matched, the
                    ' last one read would be the value kept.
                    HttpContext.Current.Session("TotalLicenseCount") = objDataReader("NoLicenses").ToString
                Loop

            End If


        Catch ex As Exception

            ' These two messages send the browser to the data-integrity error page;
            ' ErrorRedirectString is still empty here, so the URL is built from the method name,
            ' giving method=QueryAvailableLicenses. Any other exception is stored in session,
            ' logged, and then swallowed, so the page carries on.
            If ex.Message = "RedirectException" Or ex.Message = "Padding is invalid and cannot be removed." Then
                If ErrorRedirectString.ToString = "" Then
                    ErrorRedirectString = "/error/dataintegrityerror.aspx?method=" & HttpContext.Current.Server.UrlEncode(System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                HttpContext.Current.Response.Redirect(ErrorRedirectString, True)
            Else
                HttpContext.Current.Session("ErrorCode") = ex.Message.ToString
                HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            End If

        Finally

            ' Released on the error path too, so the connection goes back to the pool.
            If objDataReader IsNot Nothing Then objDataReader.Dispose()
            If objOleDbCommand IsNot Nothing Then objOleDbCommand.Dispose()
            If objConnection IsNot Nothing Then objConnection.Dispose()

        End Try


    End Sub

    ''' <summary>
    ''' When CheckLicenseCount returns anything but True, no redirect happens and the postback
    ''' simply re-renders this page.
    ''' </summary>
    Protected Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        If License.CheckLicenseCount() = True Then Response.Redirect("add.aspx")
    End Sub

    ''' <summary>
    ''' Not attached by a Handles clause here; it acts on the row whose packed value ItemDataBound
    ''' stored on the clicked item. The parts come back in the order UserID, FirstName, Surname,
    ''' ExpiryDate, ExpiryType, Enabled, and the sixth part is not read here.
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(sender As Object, e As Telerik.Web.UI.RadMenuEventArgs)

        ' Uses the same separator character as ItemDataBound; for example,
        ' "user1<sep>Ann<sep>Lee<sep><sep><sep>True" splits into six parts, with the two expiry
        ' parts empty. A separator inside a name would shift every later index.
        Dim SplitValues() As String = e.Item.Value.ToString.Split(New Char() {ChrW(191)})
        ' Set before the Select so that every branch, including the ones that redirect, leaves the
        ' chosen row's details in session.
        Session("ForUserID") = SplitValues(0)
        Session("ForFirstName") = SplitValues(1)
        Session("ForSurname") = SplitValues(2)
        Session("ExpiryDate") = SplitValues(3)
        Session("ExpiryType") = SplitValues(4)

        ' Dispatches on the item's display text, which must match the markup and the
        ' FindItemByText strings in ItemDataBound exactly.
        Select Case e.Item.Text

            Case "Add to Local Security Groups"

                Response.Redirect("/admin/users/addlocalgroups.aspx")

            Case "Toggle Status - Enabled or Disabled"

                ' Rebind makes the grid call NeedDataSource again, so the new enabled status and
                ' license counts are shown.
                Passwordstate.User.ToggleAccountStatus(SplitValues(0))
                ' Force refresh
                Me.RadGrid1.Rebind()

            Case "Reset Any Accepted UAPs For User"

                Passwordstate.User.ResetAcceptedUAP(SplitValues(0))

            Case "Set Expiry Date"

                Session("ExpiryDate") = SplitValues(3)

                ' Opens the expiry dialog through a function in the top window once the postback
                ' returns; the session values set above are what that dialog has available.
                Dim js As String = "top.openMyRadWindow('/admin/users/setexpirydate.aspx', 520, 460);"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OpenWindow", js.ToString(), True)

            Case "View Email Notifications"

                Session("ForUserName") = SplitValues(1) & " " & SplitValues(2)

                Response.Redirect("/admin/users/notifications.aspx")

            Case "Resend Welcome Email"

                Passwordstate.Email.ResendWelcomeEmail(SplitValues(0))

            Case "Impersonate Users Account"

                ' The audit text and the notification emails both read the administrator's own
                ' Session FirstName, Surname and UserID, so they must run before the session
                ' UserID is replaced with the impersonated user's ID below.
                HttpContext.Current.Session("ImpersonatingUser") = "True"
                HttpContext.Current.Session("NavigatedFromAdministration") = "False"
                Audit.AddAuditing("User Identity Impersonated", Session("FirstName") & " " & Session("Surname") & " (" & Session("UserID") & ") has impersonated the user's account " & SplitValues(1) & " " & SplitValues(2) & " (" & SplitValues(0) & ").", 0, 0)

                ' Let's send out an email to all Administrators of Passwordstate that someone is impersonating a users account
                SendImpersonateUserEmails(SplitValues(0), SplitValues(1), SplitValues(2))

                ' Forms-based logins re-authenticate as the target user with an empty password and
                ' False, and they reset the list IDs only if that call returns True; Active
                ' Directory logins load the target's AD details and reset the list IDs
                ' unconditionally.
                If HttpContext.Current.Session("FormsBasedAuthentication") = True Then

                    ' The target's ID is stored lower-cased, and that value becomes the session
                    ' identity for later pages.
                    HttpContext.Current.Session("UserID") = LCase(SplitValues(0))

                    If Authenticate.AuthenticateUser(HttpContext.Current.Session("UserID"), "", False) = True Then

                        ' If we are impersonating someone, let's set the PasswordList to 0, so other security screens will work as it is based on the passwordlist the user is logged in as
                        ' We also need to set the PasswordListID to 0, so we are not impersonating a shared list, as the HP_PasswordListID is used for impersonating
                        HttpContext.Current.Session("HP_PasswordListID") = "0"
                        HttpContext.Current.Session("PasswordListID") = "0"

                    End If

                Else

                    HttpContext.Current.Session("UserID") = LCase(SplitValues(0))
                    Authenticate.QueryADAuthenticationDetails(HttpContext.Current.Session("UserID"), True, False)

                    ' If we are impersonating someone, let's set the PasswordList to 0, so other security screens will work as it is based on the passwordlist the user is logged in as
                    ' We also need to set the PasswordListID to 0, so we are not impersonating a shared list, as the HP_PasswordListID is used for impersonating
                    HttpContext.Current.Session("HP_PasswordListID") = "0"
                    HttpContext.Current.Session("PasswordListID") = "0"

                End If

                ' Navigation to the home page happens in the browser through a startup script, not
                ' through a server redirect.
                Dim js As String = "redirectToHome();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "MyJavascript", js.ToString(), True)

            Case "Delete"

                ' Called before the account is deleted, so its queries run against the user's
                ' group memberships and access entries as they stand before removal.
                SendPasswordResetReminder(SplitValues(0))
                Passwordstate.User.DeleteUserAccount(SplitValues(0), SplitValues(1), SplitValues(2))

                ' Force refresh
                Me.RadGrid1.Rebind()

        End Select

    End Sub

    ''' <summary>
    ''' Finds every password list that is not a folder and that the user can reach, either through a
    ''' security group or through a direct access entry, and asks for a password-reset
    ''' recommendation on each one. UNION drops duplicate rows, so a list reached both ways is
    ''' handled once.
    ''' </summary>
    Public Sub SendPasswordResetReminder(ByVal UserID As String)

        Dim ErrorRedirectString As String = ""
        Dim ErrorLogString As String = ""
        Dim SQLQuery As String = ""
        Dim PasswordListID As Integer = 0
        'We need to define an SQL command object
        Dim objOleDbCommand As OleDbCommand = Nothing
        'We need to execute an SQL statement
        Dim objConnection As OleDbConnection = Nothing
        'Will contain data returned by the SQL Statement
        Dim objDataReader As OleDbDataReader = Nothing

        Try

            objConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            'We need to define an SQL command object
            objOleDbCommand = New OleDbCommand(SQLQuery, objConnection)
            'Open the database connection
            objConnection.Open()

            SQLQuery = "SELECT PasswordListsACL.PasswordListID, PasswordLists.PasswordList "
            SQLQuery += "FROM [SecurityGroupsMembership] "
            SQLQuery += "INNER JOIN [PasswordListsACL] ON SecurityGroupsMembership.SecurityGroupID = PasswordListsACL.SecurityGroupID "
            SQLQuery += "INNER JOIN [PasswordLists] ON PasswordLists.PasswordListID = PasswordListsACL.PasswordListID "
            SQLQuery += "WHERE (SecurityGroupsMembership.UserID = ?) AND (PasswordLists.Folder = 0) "
            SQLQuery += "UNION "
            SQLQuery += "SELECT PasswordListsACL.PasswordListID, PasswordLists.PasswordList "
            SQLQuery += "FROM [UserAccounts] "
            SQLQuery += "INNER JOIN [PasswordListsACL] ON UserAccounts.UserID = PasswordListsACL.UserID "
            SQLQuery += "INNER JOIN [PasswordLists] ON PasswordLists.PasswordListID = PasswordListsACL.PasswordListID "
            SQLQuery += "WHERE (UserAccounts.UserID = ?) AND (PasswordLists.Folder = 0)"

            objOleDbCommand = New OleDbCommand(SQLQuery, objConnection)
            ' OLE DB binds "?" placeholders by position and ignores the names, so the same value
            ' is added twice, once for each placeholder in the query.
            objOleDbCommand.Parameters.AddWithValue("UserID", UserID)
            objOleDbCommand.Parameters.AddWithValue("UserID", UserID)

            objDataReader = objOleDbCommand.ExecuteReader()

            If objDataReader.HasRows = True Then

                Do While objDataReader.Read()
                    ' Passes only the list's ID and name; the remaining arguments are empty
                    ' strings.
                    Passwordstate.Email.RecommendPasswordReset(objDataReader("PasswordListID"), "", objDataReader("PasswordList"), "", "")
                Loop

            End If

        Catch ex As Exception

            ' Only the "RedirectException" message redirects here; every other message, including
            ' the padding error, goes to the logging branch.
            If ex.Message = "RedirectException" Then

                If ErrorRedirectString.ToString = "" Then
                    ErrorRedirectString = "/error/dataintegrityerror.aspx?method=" & HttpContext.Current.Server.UrlEncode(System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                HttpContext.Current.Response.Redirect(ErrorRedirectString, True)

            Else
                HttpContext.Current.Session("ErrorCode") = ex.Message.ToString
                HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            End If

        Finally

            ' Released on the error path too, so the connection goes back to the pool.
            If objDataReader IsNot Nothing Then objDataReader.Dispose()
            If objOleDbCommand IsNot Nothing Then objOleDbCommand.Dispose()
            If objConnection IsNot Nothing Then objConnection.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Runs for each grid item but acts only on data rows; it prepares each row's context menu and
    ''' expiry tooltip, and applies the restrictions for the current user and for passive nodes.
    ''' </summary>
    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound

        If TypeOf e.Item Is GridDataItem Then

            Dim Menu1 As RadMenu = CType(e.Item.FindControl("RadMenu1"), RadMenu)

            ' Each of these six fields must be listed in the table view's DataKeyNames for the
            ' lookups to return values.
            Dim UserID As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("UserID").ToString()
            Dim FirstName As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("FirstName").ToString()
            Dim Surname As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Surname").ToString()
            Dim ExpiryDate As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ExpiryDate").ToString()
            Dim ExpiryType As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ExpiryType").ToString()
            Dim Enabled As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("Enabled").ToString()

            ' Packs the row into one string so every menu item can carry the whole row back in its
            ' Value; RadMenu1_ItemClick relies on this exact order.
            Dim CommandArgs As String = UserID & ChrW(191) & FirstName & ChrW(191) & Surname & ChrW(191) & ExpiryDate & ChrW(191) & ExpiryType & ChrW(191) & Enabled

            ' FindItemByText returns the item only when its text matches the markup exactly, so
            ' renaming a menu item in the markup means changing every one of these lookups.
            Menu1.FindItemByText("Add to Local Security Groups").Value = CommandArgs
            Menu1.FindItemByText("Toggle Status - Enabled or Disabled").Value = CommandArgs
            Menu1.FindItemByText("Set Expiry Date").Value = CommandArgs
            Menu1.FindItemByText("Reset Any Accepted UAPs For User").Value = CommandArgs
            Menu1.FindItemByText("Resend Welcome Email").Value = CommandArgs
            Menu1.FindItemByText("Impersonate Users Account").Value = CommandArgs
            Menu1.FindItemByText("Delete").Value = CommandArgs
            Menu1.FindItemByText("View Email Notifications").Value = CommandArgs

            ' Let's disable the options of the currently logged in UserID from the context menu
            If HttpContext.Current.Session("UserID") = UserID Then
                Menu1.FindItemByText("Toggle Status - Enabled or Disabled").Enabled = False
                Menu1.FindItemByText("Set Expiry Date").Enabled = False
                Menu1.FindItemByText("Delete").Enabled = False
            End If

            ' Enabled holds the Boolean's ToString, so "False" means a disabled account, and
            ' impersonation is not offered for one.
            If Enabled = "False" Then
                Menu1.FindItemByText("Impersonate Users Account").Enabled = False
            End If

            If TypeOf e.Item Is GridDataItem Then
                Dim item As GridDataItem = DirectCast(e.Item, GridDataItem)
                ' The expiry icon lives inside the template of the ExpiryType column.
                Dim ExpiresAtImage As System.Web.UI.WebControls.Image = DirectCast(item("ExpiryType").FindControl("ExpiresAtImage"), System.Web.UI.WebControls.Image)
                ' A tooltip is added only when an expiry type is set. The user's own culture is
                ' preferred, with the session's CultureInfo as the fallback; under en-US, for
                ' example, the format becomes "{0:M/d/yyyy h:mm tt}".
                If item.GetDataKeyValue("ExpiryType").ToString() <> "" Then

                    If Session("UserCultureInfo").ToString() <> "" Then
                        Dim DateTimeFormatInfo As DateTimeFormatInfo = New CultureInfo(Session("UserCultureInfo").ToString(), False).DateTimeFormat
                        ' CDate converts the ExpiryDate key value, so that value must be
                        ' convertible to a date whenever ExpiryType is non-empty.
                        ExpiresAtImage.ToolTip = "The users account will be " & item.GetDataKeyValue("ExpiryType").ToString() & " at " & String.Format("{0:" + DateTimeFormatInfo.ShortDatePattern + " " + DateTimeFormatInfo.ShortTimePattern + "}", CDate(item.GetDataKeyValue("ExpiryDate")))
                    Else
                        Dim DateTimeFormatInfo As DateTimeFormatInfo = New CultureInfo(Session("CultureInfo").ToString(), False).DateTimeFormat
                        ExpiresAtImage.ToolTip = "The users account will be " & item.GetDataKeyValue("ExpiryType").ToString() & " at " & String.Format("{0:" + DateTimeFormatInfo.ShortDatePattern + " " + DateTimeFormatInfo.ShortTimePattern + "}", CDate(item.GetDataKeyValue("ExpiryDate")))
                    End If

                End If
            End If

            ' On a passive node the state-changing items are disabled; "View Email Notifications"
            ' and "Impersonate Users Account" stay as set above.
            If Session("PassiveNode") = True Then

                Menu1.FindItemByText("Add to Local Security Groups").Enabled = False
                Menu1.FindItemByText("Toggle Status - Enabled or Disabled").Enabled = False
                Menu1.FindItemByText("Set Expiry Date").Enabled = False
                Menu1.FindItemByText("Reset Any Accepted UAPs For User").Enabled = False
                Menu1.FindItemByText("Delete").Enabled = False
                Menu1.FindItemByText("Resend Welcome Email").Enabled = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' The EditUser command's CommandArgument comes from the markup and is handed to edit.aspx
    ''' through Session("ForUserID").
    ''' </summary>
    Protected Sub RadGrid1_ItemCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand

        If e.CommandName = "EditUser" Then
            Session("ForUserID") = e.CommandArgument
            Response.Redirect("edit.aspx")
        End If

    End Sub

    ''' <summary>
    ''' "0" turns paging off, "Save" keeps the current page size, and any other value is converted
    ''' implicitly to the new page size; for example, "50" sets PageSize to 50 with paging on.
    ''' </summary>
    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged

        Dim PageSize As String = GridActionsComboBox.SelectedValue

        If PageSize = "0" Then
            RadGrid1.AllowPaging = False
        ElseIf PageSize <> "Save" Then
            RadGrid1.AllowPaging = True
            RadGrid1.PageSize = PageSize
        Else
            ' Stores the current page size, converted to a string, so that the value saved below
            ' reflects it.
            PageSize = RadGrid1.PageSize
        End If

        ' The size passed here is "0" when paging is off, which matches the value that selected
        ' that mode.
        GridSetting.SaveGridSettings("UserAccounts", Session("ScreenResolution"), RadGrid1, PageSize)

        ' Returning to the first page keeps the page index in range after the page size changes.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()

        ' Sets the combo back to its prompt value so the next choice raises SelectedIndexChanged
        ' again.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        Dim js As String = "displayPopupMessage('Grid Settings Successfully Saved.');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "runJavaScript", js.ToString(), True)

    End Sub

    ''' <summary>
    ''' The audit entry is written first; the CSV of every user returned by QueryUsers("") is then
    ''' written straight into the current response's output writer.
    ''' </summary>
    Protected Sub ExportButton_Click(sender As Object, e As EventArgs) Handles ExportButton.Click
        Audit.AddAuditing("User Accounts Exported", HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") exported all user accounts to a csv file.", 0, 0)
        Passwordstate.Common.CreateCSVfile(False, Passwordstate.User.QueryUsers(""), "g", "", "", "", "", "", "", "", "", "", "", Response.Output, True, "")
    End Sub

    Protected Sub ImportADButton_Click(sender As Object, e As EventArgs) Handles ImportADButton.Click
        If License.CheckLicenseCount() = True Then Response.Redirect("importad.aspx")
    End Sub

    ''' <summary>
    ''' Forms-based and Windows-based logins are sent to different CSV import pages; nothing happens
    ''' when the license check does not return True.
    ''' </summary>
    Protected Sub ImportCSVButton_Click(sender As Object, e As EventArgs) Handles ImportCSVButton.Click
        If License.CheckLicenseCount() = True Then
            If HttpContext.Current.Session("FormsBasedAuthentication") = True Then
                Response.Redirect("importcsvforms.aspx")
            Else
                Response.Redirect("importcsv.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid calls this on its first bind and on every Rebind, so each call re-queries users,
    ''' reapplies the culture-based date formats to the three date columns, and refreshes the
    ''' license labels, for example after a delete or a status toggle.
    ''' </summary>
    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource

        RadGrid1.DataSource = Passwordstate.User.QueryUsers("")
        Dim DateCreatedColumn As GridBoundColumn = DirectCast(RadGrid1.Columns.FindByUniqueName("DateCreated"), GridBoundColumn)
        Dim LastLoginDateColumn As GridBoundColumn = DirectCast(RadGrid1.Columns.FindByUniqueName("LastLoginDate"), GridBoundColumn)
        Dim UAPAcceptedOnColumn As GridBoundColumn = DirectCast(RadGrid1.Columns.FindByUniqueName("UAPAcceptedOn"), GridBoundColumn)

        If Session("UserCultureInfo").ToString() <> "" Then
            Dim DateTimeFormatInfo As DateTimeFormatInfo = New CultureInfo(Session("UserCultureInfo").ToString(), False).DateTimeFormat
            DateCreatedColumn.DataFormatString = "{0:" + DateTimeFormatInfo.ShortDatePattern + " " + DateTimeFormatInfo.ShortTimePattern + "}"
            LastLoginDateColumn.DataFormatString = "{0:" + DateTimeFormatInfo.ShortDatePattern + " " + DateTimeFormatInfo.ShortTimePattern + "}"
            UAPAcceptedOnColumn.DataFormatString = "{0:" + DateTimeFormatInfo.ShortDatePattern + " " + DateTimeFormatInfo.ShortTimePattern + "}"
        Else
            Dim DateTimeFormatInfo As DateTimeFormatInfo = New CultureInfo(Session("CultureInfo").ToString(), False).DateTimeFormat
            DateCreatedColumn.DataFormatString = "{0:" + DateTimeFormatInfo.ShortDatePattern + " " + DateTimeFormatInfo.ShortTimePattern + "}"
            LastLoginDateColumn.DataFormatString = "{0:" + DateTimeFormatInfo.ShortDatePattern + " " + DateTimeFormatInfo.ShortTimePattern + "}"
            UAPAcceptedOnColumn.DataFormatString = "{0:" + DateTimeFormatInfo.ShortDatePattern + " " + DateTimeFormatInfo.ShortTimePattern + "}"
        End If

        UpdateLicenseCount()

    End Sub

    ''' <summary>
    ''' Prunes the grid's filter menu to the eleven listed functions; i advances only when an item
    ''' is kept, because RemoveAt shifts the later items down. For example, with [NoFilter, Between,
    ''' Contains], NoFilter is kept, Between is removed, and Contains moves into the same index to
    ''' be checked next.
    ''' </summary>
    Private Sub RadGrid1_Init(sender As Object, e As System.EventArgs) Handles RadGrid1.Init

        Dim menu As GridFilterMenu = Me.RadGrid1.FilterMenu
        Dim i As Integer = 0

        While i < menu.Items.Count
            If menu.Items(i).Text = "NoFilter" Or menu.Items(i).Text = "Contains" Or menu.Items(i).Text = "DoesNotContain" Or
                    menu.Items(i).Text = "StartsWith" Or menu.Items(i).Text = "EndsWith" Or menu.Items(i).Text = "EqualTo" Or
                    menu.Items(i).Text = "NotEqualTo" Or menu.Items(i).Text = "GreaterThan" Or menu.Items(i).Text = "LessThan" Or
                    menu.Items(i).Text = "GreaterThanOrEqualTo" Or menu.Items(i).Text = "LessThanOrEqualTo" Then
                i = i + 1
            Else
                menu.Items.RemoveAt(i)
            End If

        End While

    End Sub

    ''' <summary>
    ''' Any AJAX request raised through the manager clears sorting and grouping and rebinds; the
    ''' request argument is not read.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(sender As Object, e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest

        RadGrid1.MasterTableView.SortExpressions.Clear()
        RadGrid1.MasterTableView.GroupByExpressions.Clear()
        RadGrid1.Rebind()

    End Sub

    ''' <summary>
    ''' Takes the first filtering item, so the grid's filter row must be rendered; focus goes to the
    ''' UserID filter text box.
    ''' </summary>
    Protected Sub RadGrid1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadGrid1.PreRender

        Dim filteringItem As GridFilteringItem = CType(RadGrid1.MasterTableView.GetItems(GridItemType.FilteringItem)(0), GridFilteringItem)
        Dim UserID As TextBox = TryCast(filteringItem("UserID").Controls(0), TextBox)
        UserID.Focus()

        ' Let's hide all Expand Buttons for Users, who do not have a manager set
        For Each nestedViewItem As GridNestedViewItem In RadGrid1.MasterTableView.GetItems(GridItemType.NestedView)

            Dim Label1 As System.Web.UI.WebControls.Label = DirectCast(nestedViewItem.FindControl("Label1"), System.Web.UI.WebControls.Label)

            ' An empty Label1 in the nested view removes the expand button from the parent row's
            ' ExpandColumn cell.
            If Label1.Text = "" Then
                Dim parentItem As GridDataItem = nestedViewItem.ParentItem
                Dim cell As TableCell = parentItem("ExpandColumn")
                cell.Controls.Clear()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Calls License.QueryAvailableLicenses, not this page's Shared method; the labels show
    ''' whatever the two session keys hold after that call.
    ''' </summary>
    Public Sub UpdateLicenseCount()
        License.QueryAvailableLicenses()
        TotalLicenseCount.Text = Session("TotalLicenseCount")
        AvailableLicenseCount.Text = Session("AvailableLicenseCount")
    End Sub

    ''' <summary>
    ''' Calls ResetAcceptedUAP with an empty user ID, where the row menu passes one specific user's
    ''' ID.
    ''' </summary>
    Protected Sub ResetUAPButton_Click(sender As Object, e As EventArgs) Handles ResetUAPButton.Click
        Passwordstate.User.ResetAcceptedUAP("")
    End Sub

    Protected Sub ClonePermissionsButton_Click(sender As Object, e As EventArgs) Handles ClonePermissionsButton.Click
        Response.Redirect("clonepermissions.aspx")
    End Sub

    ''' <summary>
    ''' Queues a notice to the impersonated user and to security administrators, whether assigned
    ''' directly or through a security group. UNION drops duplicate rows, and rows with no email
    ''' address are skipped. The body names the impersonator from the current session, so this must
    ''' run while the session still holds the administrator's identity.
    ''' </summary>
    Public Sub SendImpersonateUserEmails(ByVal UserID As String, ByVal FirstName As String, ByVal Surname As String)

        Dim ErrorRedirectString As String = ""
        Dim ErrorLogString As String = ""
        Dim EmailAddress As String = ""
        Dim SQLQuery As String = ""
        Dim objConnection As OleDbConnection = Nothing
        Dim objOleDbCommand As OleDbCommand = Nothing
        Dim objDataReader As OleDbDataReader = Nothing

        Try

            ' Open connection to the database
            objConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
            objConnection.Open()

            SQLQuery = "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.EmailAddress "
            SQLQuery += "FROM [UserAccounts] "
            ' Only the first SELECT filters on the parameter, so the command takes a single
            ' positional value.
            SQLQuery += "WHERE (UserID = ?) "
            SQLQuery += "UNION "
            SQLQuery += "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.EmailAddress "
            SQLQuery += "FROM [SecurityAdmins] "
            SQLQuery += "INNER JOIN [UserAccounts] ON UserAccounts.UserID = SecurityAdmins.UserID "
            SQLQuery += "UNION "
            SQLQuery += "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.EmailAddress "
            SQLQuery += "FROM [SecurityAdmins] "
            SQLQuery += "INNER JOIN [SecurityGroups] ON SecurityAdmins.SecurityGroupID = SecurityGroups.SecurityGroupID "
            SQLQuery += "INNER JOIN [SecurityGroupsMembership] ON SecurityGroups.SecurityGroupID = SecurityGroupsMembership.SecurityGroupID "
            SQLQuery += "INNER JOIN [UserAccounts] ON UserAccounts.UserID = SecurityGroupsMembership.UserID "

            objOleDbCommand = New OleDbCommand(SQLQuery, objConnection)
            objOleDbCommand.Parameters.AddWithValue("UserID", UserID)
            objDataReader = objOleDbCommand.ExecuteReader()

            If objDataReader.HasRows = True Then

                'emails are in the reader, let's loop through the records, and send an email to each Security Administrator for that record
                Do While objDataReader.Read()
                    EmailAddress = objDataReader("EmailAddress").ToString
                    If EmailAddress <> "" Then

                        ' Let's construct the email body
                        Dim HTMLstring As String = ""
                        HTMLstring = "Please be aware " & Session("FirstName") & " " & Session("Surname") & " (" & Session("UserID") & ") is currently impersonating the account of " & FirstName & " " & Surname & " (" & UserID & ") within Passwordstate. Emails have been sent to the user who is being impersonated, plus all Security Administrators. An Audit record of the category 'User Identity Impersonated' has also been added.<br><br>"
                        HTMLstring += "Impersonation should only ever occur when a Security Administrator of Passwordstate is troubleshooting issues with the user who is being impersonated.<br><br>"
                        HTMLstring += "If you believe this impersonation should not be taking place, please contact one of your Security Administrators to investigtate."

                        ' Let's send the email
                        If HttpContext.Current.Session("User Account Impersonation") = True Then
                            ' The recipient's ID, address and first name come from the current
                            ' row; the HTML body is the same for every recipient.
                            Email.QueueEmail("User Account Impersonation", objDataReader("UserID"), objDataReader("EmailAddress").ToString, objDataReader("FirstName").ToString, "", "", "", "", "", HTMLstring, "", "")
                        End If

                    End If
                Loop

            End If

        Catch ex As Exception

            If ex.Message = "RedirectException" Or ex.Message = "Padding is invalid and cannot be removed." Then
                If ErrorRedirectString.ToString = "" Then
                    ErrorRedirectString = "/error/dataintegrityerror.aspx?method=" & HttpContext.Current.Server.UrlEncode(System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                HttpContext.Current.Response.Redirect(ErrorRedirectString, True)
            Else
                HttpContext.Current.Session("ErrorCode") = ex.Message.ToString
                HttpContext.Current.Session("stacktrace") = ex.StackTrace.ToString
                Common.AddDebugInfoData("General Error", "Error Code = " & ex.Message.ToString & ", StackTrace = " & ex.StackTrace.ToString, "Error")
            End If

        Finally

            ' Released on the error path too, so the connection goes back to the pool.
            If objDataReader IsNot Nothing Then objDataReader.Dispose()
            If objOleDbCommand IsNot Nothing Then objOleDbCommand.Dispose()
            If objConnection IsNot Nothing Then objConnection.Dispose()

        End Try

    End Sub

    Protected Sub ImportLocalAccountsButton_Click(sender As Object, e As EventArgs) Handles ImportLocalAccountsButton.Click
        If License.CheckLicenseCount() = True Then Response.Redirect("importlocalaccounts.aspx")
    End Sub

    ''' <summary>
    ''' The two If blocks test the selected value separately; each one alerts when no rows are
    ''' selected, otherwise acts on each selected row, rebinds so NeedDataSource refreshes the grid
    ''' and license counts, and shows a confirmation.
    ''' </summary>
    Protected Sub BulkActionsCombobox_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles BulkActionsCombobox.SelectedIndexChanged

        If BulkActionsCombobox.SelectedValue = "Delete" Then

            ' Let's check to see if the user has select more than 0 entries
            If RadGrid1.SelectedItems.Count = 0 Then
                RadAjaxManager1.Alert("You have not selected any User Accounts to process.")
            Else

                For Each item As GridDataItem In RadGrid1.SelectedItems
                    ' Bulk delete calls only DeleteUserAccount; the single-row menu delete also
                    ' queues password-reset recommendations first.
                    Passwordstate.User.DeleteUserAccount(item.GetDataKeyValue("UserID"), item.GetDataKeyValue("FirstName"), item.GetDataKeyValue("Surname"))
                Next

                RadGrid1.Rebind()

                Dim js As String = "displayPopupMessage(""User Accounts have been successfully deleted."");"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "javascriptFunction", js.ToString(), True)

            End If

        End If

        If BulkActionsCombobox.SelectedValue = "Toggle Status - Enabled or Disabled" Then

            ' Let's check to see if the user has select more than 0 entries
            If RadGrid1.SelectedItems.Count = 0 Then
                RadAjaxManager1.Alert("You have not selected any User Accounts to process.")
            Else

                For Each item As GridDataItem In RadGrid1.SelectedItems
                    Passwordstate.User.ToggleAccountStatus(item.GetDataKeyValue("UserID"))
                Next

                RadGrid1.Rebind()

                Dim js As String = "displayPopupMessage(""User Accounts enabled/disabled status have been successfully toggled."");"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "javascriptFunction", js.ToString(), True)

            End If

        End If

        ' Clearing the selection lets the same bulk action be chosen again and raise the event.
        BulkActionsCombobox.SelectedValue = ""

    End Sub

End Class
