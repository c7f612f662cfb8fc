''' <summary>
''' Opening the User Accounts page, as each kind of account and setting sees it.
''' </summary>
<Collection("Site")>
Public Class OpeningTests

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test opens its own browser on a freshly
    ''' reset database, signed in as the account that test needs.
    ''' </summary>
    Private ReadOnly Site As Site

    Public Sub New(ByVal Site As Site)
        Me.Site = Site
        Site.Reset()
    End Sub

    ''' <summary>
    ''' Collapses every run of whitespace to one space, so assertions on cell markup do not depend
    ''' on the page's line breaks or indentation.
    ''' </summary>
    Private Shared Function Flat(ByVal Html As String) As String
        Return Regex.Replace(Html, "\s+", " ")
    End Function

    <Fact>
    Public Sub ListAccounts_ShowsTenRowsWithTheirColumnsInTheSessionCulture()
        Dim Page As Browser = New Browser(Site, "admin").Open()

        Assert.Equal(200, CInt(Page.Response.StatusCode))
        Assert.Contains(".BaseColor { background-color: #1ba1e2;", Page.Html)
        ' Only 10 of the 12 accounts appear, because the default page size applies.
        Assert.Equal(10, Page.Accounts().Length)
        Dim Carol As String = Flat(Page.Row("carol"))
        Assert.Matches(">carol</a>", Carol)
        Assert.Contains("<td>Carol</td><td>Smith</td><td>Internal</td>", Carol)
        Assert.Contains("<a href=""mailto:carol@example.test;""", Carol)
        ' The department text is HTML-encoded, so R&D appears as R&amp;D.
        Assert.Contains(" R&amp;D ", Carol)
        ' admin's session culture writes dates month first with a 12-hour clock. For boss, the
        ' same value is written day first with a 24-hour clock.
        Assert.Contains(">1/7/2026 11:00 AM</td>", Carol)
        Assert.Contains("title=""The users account will be Disabled at 6/30/2027 5:00 PM""", Carol)
        Assert.Contains("src=""/images/yes.png""", Carol)
        Assert.Contains("src=""/images/no.png""", Page.Row("erin"))
        Assert.Contains("spacer.gif", Page.Row("erin"))
        ' dave's 230-pixel-wide cell holds only a non-breaking space.
        Assert.Contains("<td style=""width:230px;""> &nbsp; </td>", Flat(Page.Row("dave")))
    End Sub

    <Fact>
    Public Sub ListAccounts_UsesTheAccountsOwnCulture()
        Dim Page As Browser = New Browser(Site, "boss").Open()

        Assert.Contains(">07/01/2026 11:00</td>", Page.Row("carol"))
    End Sub

    <Fact>
    Public Sub ListAccounts_SendsAnUnknownAccountToAnErrorPage()
        Dim Page As Browser = New Browser(Site, "nobody").Open()

        ' Browser follows no redirect, so Location shows the error page the unknown account is
        ' sent to.
        Assert.StartsWith("/error/", Page.Location)
    End Sub

    <Fact>
    Public Sub RefuseNonAdministrators_RedirectsAnAccountWithoutTheRole()
        ' dave lacks the role and is redirected; boss has it and gets the page.
        Assert.Equal("/error/nonsecurityadmin.aspx", New Browser(Site, "dave").Open().Location)
        Assert.Equal("", New Browser(Site, "boss").Open().Location)
    End Sub

    <Fact>
    Public Sub FormsBasedAuthentication_HidesTheDirectoryImports()
        Assert.Contains(">Add From AD<", New Browser(Site, "admin").Open().Html)

        ' Reset rebuilds the database with the setting changed, and a new browser opens the page
        ' afresh under it.
        Site.Reset("UPDATE SystemSettings SET FormsBasedAuthentication = 1;")
        Dim Page As Browser = New Browser(Site, "admin").Open()

        Assert.DoesNotContain(">Add From AD<", Page.Html)
        Assert.DoesNotContain(">Import Local Accounts<", Page.Html)
        Assert.Contains(">Import<", Page.Html)
    End Sub

    <Fact>
    Public Sub PassiveNode_DisablesEveryChangeAction()
        Site.Reset("UPDATE SystemSettings SET PassiveNode = 1;")
        Dim Page As Browser = New Browser(Site, "admin").Open()

        ' Each change link must be drawn with the disabled class and carry no postback.
        For Each Link As String In New String() {"Add", "Add From AD", "Import Local Accounts", "Clone User Permissions", "Reset Accepted UAPs For All Users", "Import"}
            Assert.Matches("<a [^>]*class=""[^""]*stLink_Disabled""[^>]*>" & Link & "<", Page.Html)
            Assert.DoesNotMatch("__doPostBack[^>]*>" & Link & "<", Page.Html)
        Next
        Assert.DoesNotContain("ResetUAPsButtonClicked", Page.Html)
        Assert.Matches("<select name=""BulkActionsCombobox""[^>]*disabled", Page.Html)
        Assert.Matches("<select name=""GridActionsComboBox""[^>]*disabled", Page.Html)
        Dim Carol As String = Page.Row("carol")
        For Each Item As String In New String() {"Add to Local Security Groups", "Toggle Status - Enabled or Disabled", "Set Expiry Date", "Reset Any Accepted UAPs For User", "Delete", "Resend Welcome Email"}
            Assert.Matches("rmDisabled(?:(?!</li>).)*>" & Item & "<", Carol)
        Next
        ' Impersonation, notifications and Export still post back on a passive node.
        Assert.Matches("__doPostBack[^>]*>(<[^>]*>)*Impersonate Users Account<", Carol)
        Assert.Matches("__doPostBack[^>]*>(<[^>]*>)*View Email Notifications<", Carol)
        Assert.Matches("__doPostBack[^>]*>Export<", Page.Html)
    End Sub

    <Fact>
    Public Sub LicenseCounts_StayEmptyWithoutALicence()
        Dim Page As Browser = New Browser(Site, "admin").Open()

        Assert.Contains("Total License Count: <span id=""TotalLicenseCount"" style=""font-weight:bold;""></span>", Page.Html)
        Assert.Contains("Available License Count: <span id=""AvailableLicenseCount"" style=""font-weight:bold;""></span>", Page.Html)
        Assert.Contains(">Buy More Licenses<", Page.Html)
    End Sub

    <Fact>
    Public Sub OwnRowAndDisabledAccounts_DisableTheirMenuItems()
        Dim Page As Browser = New Browser(Site, "admin").Open()

        ' The admin's own row disables these items, while carol's row keeps them as live
        ' postbacks.
        For Each Item As String In New String() {"Toggle Status - Enabled or Disabled", "Set Expiry Date", "Delete"}
            Assert.Matches("rmDisabled(?:(?!</li>).)*>" & Item & "<", Page.Row("admin"))
            Assert.Matches("__doPostBack[^>]*>(<[^>]*>)*" & Item & "<", Page.Row("carol"))
        Next
        ' erin's account is disabled, so impersonating it is disabled too.
        Assert.Matches("rmDisabled(?:(?!</li>).)*>Impersonate Users Account<", Page.Row("erin"))
        Assert.Matches("__doPostBack[^>]*>(<[^>]*>)*Impersonate Users Account<", Page.Row("carol"))
    End Sub

    <Fact>
    Public Sub ExpandRow_ListsTheGroupsByNameWithTheirDescriptions()
        ' "+" expands carol's row; the detail is the next table row after her checkbox value.
        Dim Page As Browser = New Browser(Site, "admin").Open().RowClick("carol", "+")

        Dim Groups As String = Flat(Regex.Match(Page.Html, "value=""carol"".*?<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Groups(1).Value)
        ' Groups are listed in name order, local groups with the local icon, and Blank has no
        ' description, so no empty "()" appears.
        Assert.Matches("securitygroupslocal.png""[^>]*/> Admins \(Ops\) <br />.*securitygroupslocal.png""[^>]*/> Blank <br />.*securitygroups.png""[^>]*/> Domain Users <br />", Groups)
        Assert.DoesNotContain("()", Groups)

        Page.RowClick("user06", "+")
        ' user06's expanded row lists no groups at all.
        Assert.DoesNotContain("securitygroups", Regex.Match(Page.Html, "value=""user06"".*?<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Groups(1).Value)
    End Sub

    <Fact>
    Public Sub PageSortFilter_MoveNarrowAndOrderTheRows()
        Dim Page As Browser = New Browser(Site, "admin").Open()
        Assert.Contains("document.getElementById('RadGrid1_ctl00_f_FT2').focus();", Page.Html)
        Assert.Contains("<option value=""DoesNotContain"">", Page.Html)
        Assert.DoesNotContain("<option value=""IsEmpty"">", Page.Html)

        ' Page 2 leaves admin out and shows user12.
        Assert.Equal("", Page.Click("Next").Row("admin"))
        Assert.NotEqual("", Page.Row("user12"))

        ' The sort keeps the grid on page 2, so after the order is reversed boss leads.
        Page.Click("UserID").Click("UserID ▲")
        Assert.Equal("boss", Page.Accounts()(0))

        ' The filter "SMI" matches regardless of case and keeps the reversed order, so erin comes
        ' before carol.
        Page.PostBack("RadGrid1$ctl00$f$FT4", "", "RadGrid1$ctl00$f$FT4", "SMI")
        Assert.Equal({"erin", "carol"}, Page.Accounts())

        Page.PostBack("RadGrid1$ctl00$f$FT4", "", "RadGrid1$ctl00$f$FT4", "nomatch")
        Assert.Empty(Page.Accounts())
    End Sub

End Class
