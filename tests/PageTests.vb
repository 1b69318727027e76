' One test a job of the Grant New Permissions page, with the rules and error paths that the job rests on, driven over HTTP.
Public Class AddFolderPermissionsTests
    Implements IClassFixture(Of Site)

    ''' <summary>
    ''' Signs in as admin at site 0 on list 1. The stub sign-in copies each of these pairs into the
    ''' session.
    ''' </summary>
    Private Const Admin As String = "UserID=admin&SiteID=0&PasswordListID=1"
    Private Const Results As String = "SearchResultsListBox"
    Private ReadOnly Site As Site
    Private ReadOnly Browser As Browser

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with a fresh Browser, while
    ''' the Site fixture and its database are shared across the whole class.
    ''' </summary>
    Public Sub New(ByVal Site As Site)
        Me.Site = Site
        Browser = New Browser(Site)
    End Sub

    Private Sub Search(ByVal Text As String)
        ' Image buttons post name.x and name.y, and Web Forms takes that pair as a click on
        ' SearchButton.
        Browser.Post("SearchTextBox", Text, "SearchButton.x", "1", "SearchButton.y", "1")
    End Sub

    Private Sub SearchGroups(ByVal Text As String)
        ' Changes the radio selection first, in its own post, and then searches.
        Browser.Post("SearchForRadioButton", "Security Group")
        Search(Text)
    End Sub

    ' Selects the entries of the list that show the texts, and clicks the button.
    Private Sub Click(ByVal Button As String, ByVal ListName As String, ByVal ParamArray Entries() As String)
        ' Posts the button's name, which Web Forms reads as a click. The list box posts option
        ' indexes, so each entry text is turned into its index, and repeating the list's name
        ' selects several entries at once.
        Dim Fields As New List(Of String) From {Button, "x"}
        For Each Entry As String In Entries
            Fields.AddRange({ListName, Browser.Index(ListName, Entry)})
        Next
        Browser.Post(Fields.ToArray())
    End Sub

    <Fact>
    Public Sub OpenShowsTheFolderAndTheSiteLocations()
        Browser.SignIn(Admin)
        Assert.Contains("<strong>'Team Folder'</strong> Folder", Browser.Html)
        Assert.Contains("value=""*""", Browser.Input("SearchTextBox"))
        Assert.Equal({"Internal"}, Browser.Texts("Sites"))
        ' Rita signs in at site 1 and sees Remote One beside Internal, which admin at site 0 does
        ' not see.
        Browser.SignIn("UserID=rita&SiteID=1&PasswordListID=1")
        Assert.Equal({"Internal", "Remote One"}, Browser.Texts("Sites"))
    End Sub

    <Theory>
    <InlineData("", "Sign in with")>
    <InlineData("UserID=admin&SiteID=0&PasswordListID=99", "Page = /addfolderpermissions.aspx, Method = Page_Load")>
    <InlineData("UserID=viewer&SiteID=0&PasswordListID=1", "Insufficient Permissions")>
    <InlineData("UserID=grpadmin&SiteID=0&PasswordListID=1", "Grant New Permissions")>
    <InlineData("UserID=viewer&SiteID=0&PasswordListID=1&NavigatedFromAdministration=True", "Grant New Permissions")>
    Public Sub OpenGuardsTheFolder(ByVal SignIn As String, ByVal Shown As String)
        ' With no session, the page redirects to the sign-in handler, which, having no UserID,
        ' writes its usage text that begins "Sign in with". ID 99 gives the page's error text.
        ' Viewer is refused unless NavigatedFromAdministration is set. Grpadmin is let in.
        If SignIn = "" Then Browser.Get("/addfolderpermissions.aspx") Else Browser.SignIn(SignIn)
        Assert.Contains(Shown, Browser.Html)
    End Sub

    <Fact>
    Public Sub SearchUsersMatchesTheTextInTheSelectedSite()
        Browser.SignIn(Admin)
        ' "bak" matches the surname Baker, and the option's tooltip shows the name and the UserID.
        Search("bak")
        Assert.Equal({"Bob Baker"}, Browser.Texts(Results))
        Assert.Contains("title=""Bob Baker (bob)""", Browser.Options(Results)(0))
        Search("*")
        Assert.Equal({"Ann Admin", "Bob Baker", "Carl Cole", "Dan Dole", "Gus Group", "Val Viewer"}, Browser.Texts(Results))
        Search("zzz")
        Assert.Empty(Browser.Texts(Results))
        Assert.Contains("Status: No user details found", Browser.Html)
    End Sub

    <Fact>
    Public Sub SearchRestrictedToCommonGroupsUnlessFromAdministration()
        ' With the restriction on, bob sees only the users who share a group with him, and only
        ' his own group.
        Browser.SignIn("UserID=bob&SiteID=0&PasswordListID=1&RestrictUserSearchToCommonGroups=True")
        Search("*")
        Assert.Equal({"Bob Baker", "Gus Group"}, Browser.Texts(Results))
        SearchGroups("*")
        Assert.Equal({"Local Admins"}, Browser.Texts(Results))
        ' From Administration the restriction is lifted, so all six users appear.
        ' PreventSecAdminPLPermissions then greys out, italicises and disables only bob's own
        ' entry.
        Browser.SignIn("UserID=bob&SiteID=0&PasswordListID=1&RestrictUserSearchToCommonGroups=True&NavigatedFromAdministration=True&PreventSecAdminPLPermissions=True")
        Search("*")
        Assert.Equal(6, Browser.Texts(Results).Count)
        Dim Own As String = Browser.Options(Results)(Browser.Index(Results, "Bob Baker"))
        Assert.Contains("disabled=""disabled""", Own)
        Assert.Contains("title=""Disabled as you are not allowed to grant yourself access", Own)
        Assert.Contains("color:DarkGray", Own)
        Assert.Contains("font-style:italic", Own)
        Assert.DoesNotContain("disabled", Browser.Options(Results)(Browser.Index(Results, "Ann Admin")))
    End Sub

    <Fact>
    Public Sub SearchSecurityGroupsTellsActiveDirectoryFromLocal()
        Browser.SignIn(Admin)
        SearchGroups("*")
        ' Groups come sorted by name, and each one's tooltip and icon tell Active Directory groups
        ' from local ones.
        Assert.Equal({"AD Admins", "Local Admins"}, Browser.Texts(Results))
        Assert.Contains("title=""Active Directory Security Group""", Browser.Options(Results)(0))
        Assert.Contains("images/securitygroups_12x12.png", Browser.Options(Results)(0))
        Assert.Contains("title=""Local Security Group""", Browser.Options(Results)(1))
        Assert.Contains("images/securitygroupslocal_12x12.png", Browser.Options(Results)(1))
        Search("zzz")
        Assert.Contains("Status: No Security Group found", Browser.Html)
    End Sub

    <Fact>
    Public Sub SearchSecurityGroupsFromAdministrationDisablesTheUsersOwnGroups()
        ' Only AD Admins, the first option, is disabled here, because the admin user belongs to it
        ' and not to Local Admins.
        Browser.SignIn(Admin & "&NavigatedFromAdministration=True&PreventSecAdminPLPermissions=True")
        SearchGroups("*")
        Assert.Contains("you're a member of this Security Group", Browser.Options(Results)(0))
        Assert.Contains("disabled=""disabled""", Browser.Options(Results)(0))
        Assert.DoesNotContain("disabled", Browser.Options(Results)(1))
    End Sub

    <Fact>
    Public Sub SwitchSearchForClearsResultsAndTogglesViewMembers()
        Browser.SignIn(Admin)
        Search("*")
        ' Switching the search type empties the results, and the view-members button is enabled
        ' with the black icon only for security groups.
        Browser.Post("SearchForRadioButton", "Security Group")
        Assert.Empty(Browser.Texts(Results))
        Assert.Contains("black-view-members-16.png", Browser.Input("ViewDetailsButton"))
        Assert.DoesNotContain("aspNetDisabled", Browser.Input("ViewDetailsButton"))
        Browser.Post("SearchForRadioButton", "User")
        Assert.Contains("grey-view-members-16.png", Browser.Input("ViewDetailsButton"))
        Assert.Contains("aspNetDisabled", Browser.Input("ViewDetailsButton"))
    End Sub

    <Fact>
    Public Sub RemoteSiteLocationAllowsOnlyViewPermissions()
        Browser.SignIn("UserID=rita&SiteID=1&PasswordListID=1")
        Search("*")
        ' Choosing the remote site clears the results and disables every grant and revoke button
        ' except View, giving them a tooltip. Going back to site 0 enables them again.
        Browser.Post("Sites", "1")
        Assert.Empty(Browser.Texts(Results))
        Dim Buttons As String() = {"GrantModifyButton", "RevokeModifyButton", "GrantListAdminButton", "RevokeListAdminButton"}
        For Each Button As String In Buttons
            Assert.Contains("disabled", Browser.Input(Button))
            Assert.Contains("title=""Remote Site Location Users are only allowed View access.""", Browser.Input(Button))
        Next
        Assert.DoesNotContain("disabled", Browser.Input("GrantViewButton"))
        Search("*")
        Assert.Equal({"Rita Remote", "Rob Remote"}, Browser.Texts(Results))
        Browser.Post("Sites", "0")
        For Each Button As String In Buttons
            Assert.DoesNotContain("disabled", Browser.Input(Button))
        Next
    End Sub

    <Fact>
    Public Sub GrantAndRevokeMoveSeveralSelectedEntries()
        Browser.SignIn(Admin)
        Search("*")
        ' For each of the three permission lists, granting moves the selected entries out of the
        ' results into that list in name order: Bob comes before Dan even though Dan was picked
        ' first. Revoking puts them back into the sorted results.
        For Each Permission As String() In {({"View", "ViewPasswordsAccessListBox"}), ({"Modify", "ModifyPasswordsAccessListBox"}), ({"ListAdmin", "ListAdminAccessListBox"})}
            Click("Grant" & Permission(0) & "Button", Results, "Dan Dole", "Bob Baker")
            Assert.Equal({"Bob Baker", "Dan Dole"}, Browser.Texts(Permission(1)))
            Assert.Equal({"Ann Admin", "Carl Cole", "Gus Group", "Val Viewer"}, Browser.Texts(Results))
            Click("Revoke" & Permission(0) & "Button", Permission(1), "Bob Baker", "Dan Dole")
            Assert.Empty(Browser.Texts(Permission(1)))
            Assert.Equal({"Ann Admin", "Bob Baker", "Carl Cole", "Dan Dole", "Gus Group", "Val Viewer"}, Browser.Texts(Results))
        Next
    End Sub

    <Fact>
    Public Sub RevokingFromViewAnEntryOfAnotherSiteRemovesIt()
        Browser.SignIn("UserID=rita&SiteID=1&PasswordListID=1")
        ' Rob Remote is granted View from the remote site. After the switch back to site 0 has
        ' cleared the results, revoking takes him off the View list without putting him back among
        ' the results.
        Browser.Post("Sites", "1")
        Search("*")
        Click("GrantViewButton", Results, "Rob Remote")
        Browser.Post("Sites", "0")
        Click("RevokeViewButton", "ViewPasswordsAccessListBox", "Rob Remote")
        Assert.Empty(Browser.Texts("ViewPasswordsAccessListBox"))
        Assert.Empty(Browser.Texts(Results))
    End Sub

    <Fact>
    Public Sub SaveStoresThePermissionsAndAlertsOnExistingAccess()
        Browser.SignIn(Admin)
        Search("*")
        Click("GrantModifyButton", Results, "Carl Cole")
        SearchGroups("*")
        Click("GrantViewButton", Results, "AD Admins")
        Click("GrantListAdminButton", Results, "Local Admins")
        ' AccessNotes becomes the Reason, and posting __EVENTTARGET as SaveButton raises the save.
        Browser.Post("AccessNotes", "Team work", "__EVENTTARGET", "SaveButton")
        Assert.Equal("/viewfolderpermissions.aspx", Browser.Url.AbsolutePath)
        Assert.Equal("1|M|Team work", Site.Sql("SELECT PasswordListID, Permissions, Reason FROM Permissions WHERE UserID = 'carl'"))
        Assert.Equal("1|V|Team work", Site.Sql("SELECT PasswordListID, Permissions, Reason FROM Permissions WHERE SecurityGroupID = 1"))
        ' Local Admins already had an 'A' row on list 1, so Grant wrote nothing: the row keeps its
        ' empty reason, and the group is named in the alert.
        Assert.Equal("1|A|", Site.Sql("SELECT PasswordListID, Permissions, Reason FROM Permissions WHERE SecurityGroupID = 2"))
        Assert.Contains("<td>Carl Cole</td><td>User Account</td><td>Modify</td><td>Team work</td>", Browser.Html)
        Assert.Contains("<td>AD Admins</td><td>Active Directory Security Group</td><td>View</td>", Browser.Html)
        Assert.Contains("Local Security Group: Local Admins", Browser.Html)
        ' The alert is read once, because Page_Load removes it from the session, so it is gone on
        ' the next visit.
        Browser.Get("/viewfolderpermissions.aspx")
        Assert.DoesNotContain("Local Security Group: Local Admins", Browser.Html)
    End Sub

    <Fact>
    Public Sub SavePropagatesToNestedFoldersAndLists()
        Browser.SignIn(Admin & "&PropagatePermissions=True&MobileAccessPermissionsDefault=True")
        Search("*")
        Click("GrantViewButton", Results, "Dan Dole")
        Browser.Post("__EVENTTARGET", "SaveButton")
        ' Site.Sql joins columns with | and rows with a line feed. Folders 1 and 2 are written
        ' through GrantFolderAccess with no mobile access, while lists 3 and 4 get 1 from
        ' MobileAccessPermissionsDefault=True.
        Assert.Equal("1|V|" & vbLf & "2|V|" & vbLf & "3|V|1" & vbLf & "4|V|1", Site.Sql("SELECT PasswordListID, Permissions, MobileAccess FROM Permissions WHERE UserID = 'dan' ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub CancelWritesNothing()
        Browser.SignIn(Admin)
        Search("*")
        Click("GrantViewButton", Results, "Bob Baker")
        ' Cancel leads to the same page that Save does, but no Permissions row is written for bob.
        Browser.Post("__EVENTTARGET", "CancelButton")
        Assert.Equal("/viewfolderpermissions.aspx", Browser.Url.AbsolutePath)
        Assert.Equal("0", Site.Sql("SELECT COUNT(*) FROM Permissions WHERE UserID = 'bob'"))
    End Sub

    <Fact>
    Public Sub ViewMembersListsTheSelectedGroupsMembers()
        Browser.SignIn(Admin)
        SearchGroups("Local")
        Assert.Contains("return viewSecurityGroupMembership();", Browser.Input("ViewDetailsButton"))
        ' Takes the group's value from the option's data-value and hands it to the popup as s,
        ' whose lookup goes by group name.
        Dim Group As String = Regex.Match(Browser.Options(Results)(0), "data-value=""([^""]*)""").Groups(1).Value
        Browser.Get("/administration/securitygroups/labels/group_membership_popup.aspx?s=" & Uri.EscapeDataString(Group))
        Assert.Contains("<td>Bob Baker</td><td>bob</td>", Browser.Html)
        Assert.Contains("<td>Gus Group</td><td>grpadmin</td>", Browser.Html)
    End Sub

End Class
