''' <summary>
''' The User Accounts page's actions: the links under the grid, the row menu, the bulk and
''' grid layout actions, and the AJAX request, as an administrator runs them.
''' </summary>
<Collection("Site")>
Public Class ActionTests

    ''' <summary>
    ''' The same Site instance is shared by every test class in the "Site" collection, so each test
    ''' has to leave a database that the next test's Reset can replace.
    ''' </summary>
    Private ReadOnly Site As Site
    Private ReadOnly Page As Browser

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from a fresh database and an
    ''' admin browser that has already opened the page; Page.Html therefore holds the grid before
    ''' the first click.
    ''' </summary>
    Public Sub New(ByVal Site As Site)
        Me.Site = Site
        Site.Reset()
        Page = New Browser(Site, "admin").Open()
    End Sub

    ''' <summary>
    ''' Confirms the action left the browser on the grid page with a 200 response. Browser follows
    ''' no redirect, so a redirect would fail here instead of landing somewhere else.
    ''' </summary>
    Private Sub AssertStays()
        Assert.Equal(200, CInt(Page.Response.StatusCode))
        Assert.Contains("id=""RadGrid1""", Page.Html)
    End Sub

    <Fact>
    Public Sub AddAndImports_StayOnThePageWithoutALicence()
        ' Each link is found in the page returned by the previous click, so every link must still
        ' be there after the one before it has run.
        For Each Link As String In New String() {"Add", "Add From AD", "Import", "Import Local Accounts"}
            Page.Click(Link)
            AssertStays()
        Next
    End Sub

    <Fact>
    Public Sub Export_DownloadsEveryAccountAsCSVAndAudits()
        ' The office holds a comma and double quotes, so the export has to quote the field and
        ' double each inner quote, as the expected carol line shows.
        Site.Reset("UPDATE UserAccounts SET Office = 'Lab, 2nd ""floor""' WHERE UserID = 'carol';")

        Page.Click("Export")

        Assert.Equal("text/csv", Page.Response.Content.Headers.ContentType.MediaType)
        Assert.Contains("attachment; filename=UserAccounts.csv", Page.Response.Content.Headers.ContentDisposition.ToString())
        ' After the trailing newline is trimmed, 13 lines are the header plus all 12 accounts,
        ' although the grid shows only 10 per page.
        Dim Lines() As String = Page.Html.TrimEnd().Split(ControlChars.Lf)
        Assert.Equal(13, Lines.Length)
        Assert.StartsWith("UserID,FirstName,Surname,SiteLocation,EmailAddress,Department,Office,LastLoginDate,DateCreated,UAPAcceptedOn,Enabled,ExpiryType,ExpiryDate", Lines(0))
        Assert.Contains("carol,Carol,Smith,Internal,carol@example.test,R&D,""Lab, 2nd """"floor"""""",", Page.Html)
        ' The response must be the file alone, with no page markup written after it.
        Assert.DoesNotContain("<html", Page.Html)
        ' Site.Sql joins columns with "|" and rows with line feeds, so this equality also proves
        ' exactly one audit row was written.
        Assert.Equal("User Accounts Exported|Ada Min (admin) exported all user accounts to a csv file.", Site.Sql("SELECT ActivityType, Description FROM Auditing"))
    End Sub

    <Fact>
    Public Sub ClonePermissions_RedirectsToItsPage()
        Assert.EndsWith("clonepermissions.aspx", Page.Click("Clone User Permissions").Location)
    End Sub

    <Fact>
    Public Sub ResetAcceptedUAPsForAll_ClearsEveryAccountsAcceptance()
        ' The link's client-side handler runs only in a real browser. Click posts back directly,
        ' so the reset is tested without it.
        Assert.Contains("onclick=""return ResetUAPsButtonClicked();", Page.Html)

        Page.Click("Reset Accepted UAPs For All Users")

        Assert.Equal("0", Site.Sql("SELECT COUNT(*) FROM UserAccounts WHERE UAPAcceptedOn IS NOT NULL"))
    End Sub

    <Fact>
    Public Sub BuyMoreLicenses_RunsOnlyTheClientStandIn()
        ' The onclick returns false, so there is no postback to follow; the only check is that the
        ' script the page loads defines the function.
        Assert.Matches("onclick=""BuyMoreLicenses\(\); return false;""[^>]*>Buy More Licenses<", Page.Html)
        ' A separate HttpClient is used because Browser only ever requests the page path.
        Using Client As New HttpClient()
            Client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", "YWRtaW46eA==")
            Assert.Contains("function BuyMoreLicenses()", Client.GetStringAsync(Site.Url & "/App_JScript/cs_library-8000.min.js").Result)
        End Using
    End Sub

    <Fact>
    Public Sub AddToLocalSecurityGroups_RedirectsToItsPage()
        ' RowClick searches only carol's grid row, so the menu item matched is the one for that
        ' account.
        Assert.Equal("/admin/users/addlocalgroups.aspx", Page.RowClick("carol", "Add to Local Security Groups").Location)
    End Sub

    <Fact>
    Public Sub ToggleStatus_FlipsTheAccountAndTheGridShowsIt()
        ' Page.Row reads the postback response, so the icon checked is from the grid as it was
        ' rebound after the toggle.
        Page.RowClick("carol", "Toggle Status - Enabled or Disabled")

        Assert.Contains("src=""/images/no.png""", Page.Row("carol"))
        Assert.Equal("0", Site.Sql("SELECT Enabled FROM UserAccounts WHERE UserID = 'carol'"))
        Page.RowClick("erin", "Toggle Status - Enabled or Disabled")
        Assert.Contains("src=""/images/yes.png""", Page.Row("erin"))
    End Sub

    <Fact>
    Public Sub ResetAcceptedUAPsForUser_ClearsThatAccountOnly()
        Page.RowClick("carol", "Reset Any Accepted UAPs For User")

        ' Newlines are turned into "|" so that the two remaining accounts, admin and boss, compare
        ' as one string.
        Assert.Equal("admin|boss", Site.Sql("SELECT UserID FROM UserAccounts WHERE UAPAcceptedOn IS NOT NULL ORDER BY UserID").Replace(vbLf, "|"))
    End Sub

    <Fact>
    Public Sub SetExpiryDate_OpensTheExpiryWindow()
        Page.RowClick("carol", "Set Expiry Date")

        AssertStays()
        ' The expiry window opens through script in the returned page, not through a redirect.
        Assert.Contains("top.openMyRadWindow('/admin/users/setexpirydate.aspx', 520, 460);", Page.Html)
    End Sub

    <Fact>
    Public Sub ViewEmailNotifications_RedirectsToItsPage()
        Assert.Equal("/admin/users/notifications.aspx", Page.RowClick("carol", "View Email Notifications").Location)
    End Sub

    <Fact>
    Public Sub ResendWelcomeEmail_QueuesItToTheAccountsAddress()
        Page.RowClick("carol", "Resend Welcome Email")
        ' The queue ends up holding only carol's row, so the resend for dave queues nothing.
        Page.RowClick("dave", "Resend Welcome Email")

        Assert.Equal("Welcome Email|carol|carol@example.test", Site.Sql("SELECT EmailType, UserID, EmailAddress FROM EmailQueue"))
    End Sub

    <Fact>
    Public Sub Impersonate_AuditsEmailsAndSwitchesTheSession()
        Page.RowClick("carol", "Impersonate Users Account")

        ' Three impersonation emails are queued, to admin, boss and carol, along with one audit
        ' row.
        Assert.Contains("redirectToHome();", Page.Html)
        Assert.Equal("User Identity Impersonated|Ada Min (admin) has impersonated the user's account Carol Smith (carol).", Site.Sql("SELECT ActivityType, Description FROM Auditing"))
        Assert.Equal("admin|boss|carol", Site.Sql("SELECT UserID FROM EmailQueue WHERE EmailType = 'User Account Impersonation' ORDER BY UserID").Replace(vbLf, "|"))
        ' Reopening with the same cookie container keeps the session. Delete is disabled in
        ' carol's row, as it is for the signed-in account's own row, which shows that the session
        ' now acts as carol.
        Assert.Matches("rmDisabled(?:(?!</li>).)*>Delete<", Page.Open().Row("carol"))
    End Sub

    <Fact>
    Public Sub Impersonate_AnAccountWithCapitals_SwitchesTheSessionWhateverTheCase()
        ' Adds an account whose UserID has capitals and gives it the role, then signs in as
        ' "ADMIN" in capitals.
        Site.Reset("INSERT INTO UserAccounts (UserID, FirstName, Surname) VALUES ('Mixed', 'Max', 'Case'); INSERT INTO SecurityAdmins (Role, UserID) VALUES ('PS User Accounts', 'Mixed');")
        Dim Admin As Browser = New Browser(Site, "ADMIN").Open()

        ' RowClick returns the same browser, so Open reloads the page in the switched session.
        Admin.RowClick("Mixed", "Impersonate Users Account").Open()

        ' An empty Location means the reload was not redirected. The disabled Delete then shows
        ' that the session matched "Mixed" even though the case differs from the sign-in name.
        Assert.Equal("", Admin.Location)
        Assert.Matches("rmDisabled(?:(?!</li>).)*>Delete<", Admin.Row("Mixed"))
    End Sub

    <Fact>
    Public Sub Impersonate_UnderFormsAuthenticationWithTheTemplateOff_SendsNoEmail()
        ' Turns on forms authentication and disables the email templates; the session must still
        ' switch while no email is queued.
        Site.Reset("UPDATE SystemSettings SET FormsBasedAuthentication = 1; UPDATE EmailTemplates SET Enabled = 0;")
        Dim Admin As Browser = New Browser(Site, "admin").Open()

        Admin.RowClick("carol", "Impersonate Users Account")

        Assert.Equal("0", Site.Sql("SELECT COUNT(*) FROM EmailQueue"))
        Assert.Matches("rmDisabled(?:(?!</li>).)*>Delete<", Admin.Open().Row("carol"))
    End Sub

    <Fact>
    Public Sub Delete_RecommendsPasswordResetsThenDeletesTheAccount()
        Page.RowClick("carol", "Delete")

        ' Row returns "" once no grid row carries carol's UserID.
        Assert.Equal("", Page.Row("carol"))
        Dim Reminders As String = Site.Sql("SELECT UserID, Body FROM EmailQueue WHERE EmailType = 'Password Reset Recommended'")
        ' Three reminders: one to boss for 'Servers', and two to carol, for 'Servers' and
        ' 'Network'.
        Assert.Equal(3, Reminders.Split(ControlChars.Lf).Length)
        Assert.Contains("boss|An account with access to the password list 'Servers'", Reminders)
        Assert.Contains("carol|An account with access to the password list 'Servers'", Reminders)
        Assert.Contains("carol|An account with access to the password list 'Network'", Reminders)
        ' Three counts are added in one query, so a single "0" shows that the account, its group
        ' memberships and its ACL rows are all gone.
        Assert.Equal("0", Site.Sql("SELECT (SELECT COUNT(*) FROM UserAccounts WHERE UserID = 'carol') + (SELECT COUNT(*) FROM SecurityGroupsMembership WHERE UserID = 'carol') + (SELECT COUNT(*) FROM PasswordListsACL WHERE UserID = 'carol')"))
        Assert.Equal("User Account Deleted|Ada Min (admin) deleted the user account Carol Smith (carol).", Site.Sql("SELECT ActivityType, Description FROM Auditing"))
    End Sub

    <Fact>
    Public Sub UserIDLink_RedirectsToTheEditPage()
        Assert.EndsWith("edit.aspx", Page.RowClick("carol", "carol").Location)
    End Sub

    <Fact>
    Public Sub BulkDelete_DeletesTheSelectedRowsOrAlertsWhenNoneAre()
        ' With no RadGrid1$sel field posted, the page alerts and the count stays at 12.
        Page.PostBack("BulkActionsCombobox", "", "BulkActionsCombobox", "Delete")
        Assert.Contains("alert(""You have not selected any User Accounts to process."")", Page.Html)
        Assert.Equal("12", Site.Sql("SELECT COUNT(*) FROM UserAccounts"))

        ' PostBack appends each pair, so the two RadGrid1$sel pairs post both UserIDs and the
        ' count drops from 12 to 10.
        Page.PostBack("BulkActionsCombobox", "", "BulkActionsCombobox", "Delete", "RadGrid1$sel", "carol", "RadGrid1$sel", "dave")

        Assert.Contains("displayPopupMessage(""User Accounts have been successfully deleted."");", Page.Html)
        Assert.DoesNotContain("dave", Page.Accounts())
        Assert.Equal("10", Site.Sql("SELECT COUNT(*) FROM UserAccounts"))
    End Sub

    <Fact>
    Public Sub BulkToggleStatus_TogglesTheSelectedRowsOrAlertsWhenNoneAre()
        Page.PostBack("BulkActionsCombobox", "", "BulkActionsCombobox", "Toggle Status - Enabled or Disabled")
        Assert.Contains("alert(""You have not selected any User Accounts to process."")", Page.Html)

        Page.PostBack("BulkActionsCombobox", "", "BulkActionsCombobox", "Toggle Status - Enabled or Disabled", "RadGrid1$sel", "carol", "RadGrid1$sel", "erin")

        Assert.Contains("src=""/images/no.png""", Page.Row("carol"))
        Assert.Contains("src=""/images/yes.png""", Page.Row("erin"))
        ' Only carol is disabled afterwards: carol was flipped to disabled and erin to enabled.
        Assert.Equal("carol", Site.Sql("SELECT UserID FROM UserAccounts WHERE Enabled = 0"))
    End Sub

    <Fact>
    Public Sub GridLayout_SavesThePageSizeForTheNextVisit()
        ' A page size of 20 shows all 12 accounts, and the combobox goes back to its placeholder
        ' option.
        Page.PostBack("GridActionsComboBox", "", "GridActionsComboBox", "20")
        Assert.Equal(12, Page.Accounts().Length)
        Assert.Contains("<option value=""Grid Layout Actions..."" selected=""selected""", Page.Html)
        Page.PostBack("GridActionsComboBox", "", "GridActionsComboBox", "Save")
        Assert.Equal("20", Site.Sql("SELECT PageSize FROM GridSettings WHERE UserID = 'admin' AND GridName = 'UserAccounts'"))
        ' A new browser has a new session, so its 12 rows can only come from the saved
        ' GridSettings row.
        Assert.Equal(12, New Browser(Site, "admin").Open().Accounts().Length)

        Page.PostBack("GridActionsComboBox", "", "GridActionsComboBox", "0")
        ' Choosing 0 is stored without a Save. The whole-table query returns one row, so admin's
        ' is the only GridSettings row.
        Assert.Equal("0", Site.Sql("SELECT PageSize FROM GridSettings"))
        Assert.DoesNotContain("rgPager", New Browser(Site, "admin").Open().Html)
        ' boss has no saved setting and still sees the default 10 rows.
        Assert.Equal(10, New Browser(Site, "boss").Open().Accounts().Length)
    End Sub

    <Fact>
    Public Sub AjaxRequest_ClearsTheSortAndRebinds()
        ' The second click, on the header that now shows the arrow, reverses the order, so user12
        ' comes first.
        Page.Click("UserID").Click("UserID ▲")
        Assert.Equal("user12", Page.Accounts()(0))

        ' The "Rebind" argument clears the sort, so admin leads again and the header loses its
        ' arrow.
        Page.PostBack("RadAjaxManager1", "Rebind")

        Assert.Equal("admin", Page.Accounts()(0))
        Assert.Contains(">UserID</a>", Page.Html)
    End Sub

End Class
