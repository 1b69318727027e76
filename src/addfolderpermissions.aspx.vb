Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

''' <summary>
''' Code-behind for the page that adds View ("V"), Modify ("M") or Admin ("A") access on the folder
''' whose ID is in Session("PasswordListID"). Users or security groups found by a search are moved
''' into three staging lists, and SaveButton writes all of them at once.
''' </summary>
Public Class passwords_shared_addfolderpermissions
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each control is declared WithEvents so that the Handles clauses below can bind its events.
    ''' The fields are filled in from the page markup before Page_Load runs.
    ''' </summary>
    Protected WithEvents litHead As System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock2 As Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As System.Web.UI.WebControls.Image
    Protected WithEvents RadCodeBlock1 As Telerik.Web.UI.RadCodeBlock
    Protected WithEvents RadTabStrip1 As Telerik.Web.UI.RadTabStrip
    ''' <summary>
    ''' Site filter for searches. Its value "0" is the internal site that QuerySites always puts
    ''' first, and any other value is a remote SiteID, which limits grants to View.
    ''' </summary>
    Protected WithEvents Sites As Telerik.Web.UI.RadComboBox
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents SearchTextBox As System.Web.UI.WebControls.TextBox
    Protected WithEvents SearchButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents SearchForRadioButton As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents VertSpacingImage1 As System.Web.UI.WebControls.Image
    Protected WithEvents ViewDetailsButton As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Holds the current search hits. Each item carries "MemberType" and "SiteID" attributes, and
    ''' group items also carry "SecurityGroupID". The grant and revoke handlers move these items
    ''' between this list and the three access lists.
    ''' </summary>
    Protected WithEvents SearchResultsListBox As Telerik.Web.UI.RadListBox
    Protected WithEvents RadAjaxPanel1 As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents GrantViewButton As Telerik.Web.UI.RadButton
    Protected WithEvents RevokeViewButton As Telerik.Web.UI.RadButton
    ''' <summary>
    ''' Staging list for View grants. SavePasswordListPermissions reads the items held here when the
    ''' page posts back, so an item added here is only persisted once Save is clicked.
    ''' </summary>
    Protected WithEvents ViewPasswordsAccessListBox As Telerik.Web.UI.RadListBox
    Protected WithEvents RadAjaxPanel2 As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents GrantModifyButton As Telerik.Web.UI.RadButton
    Protected WithEvents RevokeModifyButton As Telerik.Web.UI.RadButton
    Protected WithEvents ModifyPasswordsAccessListBox As Telerik.Web.UI.RadListBox
    Protected WithEvents RadAjaxPanel3 As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents GrantListAdminButton As Telerik.Web.UI.RadButton
    Protected WithEvents RevokeListAdminButton As Telerik.Web.UI.RadButton
    Protected WithEvents ListAdminAccessListBox As Telerik.Web.UI.RadListBox
    Protected WithEvents RadAjaxPanel4 As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents Image5 As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Free-text notes sent with every direct grant in SavePasswordListPermissions. Propagated
    ''' grants to nested folders and lists get an empty string instead.
    ''' </summary>
    Protected WithEvents AccessNotes As System.Web.UI.WebControls.TextBox
    Protected WithEvents AccessPermissionsPage As Telerik.Web.UI.RadPageView
    Protected WithEvents RadMultiPage1 As Telerik.Web.UI.RadMultiPage
    Protected WithEvents StatusLabel As System.Web.UI.WebControls.Label
    Protected WithEvents SaveButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents CancelButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents NormalProcessing As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents loadingImage1 As System.Web.UI.WebControls.Image
    Protected WithEvents RadAjaxLoadingPanel1 As Telerik.Web.UI.RadAjaxLoadingPanel
    Protected WithEvents loadingImage2 As System.Web.UI.WebControls.Image
    Protected WithEvents RadAjaxLoadingPanel2 As Telerik.Web.UI.RadAjaxLoadingPanel
    Protected WithEvents MainPanel As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents ValidationSummary1 As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' All setup runs on the first request only. On postbacks the combo box and list contents
        ' come back from view state, so repeating the setup would insert the "Internal" site entry
        ' a second time.
        If Not Page.IsPostBack
            Passwordstate.Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
            litHead.Text = Environment.NewLine + Passwordstate.Common.ReturnCSSStyling()
    
            ' Must run before any grant, because it caches the folder name in
            ' Session("PasswordList"), which every GrantFolderAccess call in
            ' SavePasswordListPermissions passes along.
            SetPasswordListOptions()

            Dim dt As DataTable = New DataTable
            ' A session flag set elsewhere chooses the access query. The flag is compared to the
            ' string "True", so any other value or a missing entry takes the normal,
            ' non-administration query.
            If Session("NavigatedFromAdministration") = "True" Then
                Dim IDs As String() = {Session("PasswordListID")}
                dt = Passwordstate.PasswordList.QueryPasswordListAccess_Admin(IDs)
            Else
                Dim IDs As String() = {Session("PasswordListID")}
                dt = Passwordstate.PasswordList.QueryPasswordListAccess(IDs)
            End If

            ' No access rows means the folder was not found for this caller. The method name is
            ' stored in the session so the error page can report where the failure occurred.
            ' Passing False to Redirect does not end the request, so the code below still runs.
            If dt.Rows.Count = 0 Then
                System.Web.HttpContext.Current.Session("FunctionCall") = "Page = " + Page.Request.Url.AbsolutePath + ", Method = " + System.Reflection.MethodBase.GetCurrentMethod.Name
                Response.Redirect("/error/recordnotfound.aspx", False)

            Else
                ' check permissions (again), only Admins of the Folder can add other users
                For Each dr As DataRow In dt.Rows
                    If dr("Permissions") <> "A" Then
                        Response.Redirect("/error/insufficientpermissions.aspx")	
                    End If
                Next
            End If
            dt.Dispose()

            ' Fills the site combo box before the search box gets focus, so the first search
            ' already filters on the default site.
            QuerySites()
            SearchTextBox.Focus()

        End If
    
    End Sub

    ''' <summary>
    ''' Builds the site selector. A caller whose Session("SiteID") is "0" sees only "Internal".
    ''' Anyone else also gets their own site, because only rows whose SiteID equals the session
    ''' value are added. For example, SiteID "3" produces the list [Internal(0), site 3].
    ''' </summary>
    Public Sub QuerySites()

        If Session("SiteID") <> "0" Then 
            Dim dt As DataTable
            ' A single empty ID is passed to the site query, and the loop below keeps only the row
            ' that matches the caller's site.
            Dim IDs As String() = {""}
            dt = Passwordstate.SiteLocation.QuerySiteLocations(IDs)

            Dim i As Integer = 0
            For Each dr as DataRow in dt.Rows
                ' Matching site rows go in from index 0 upward. The "Internal" entry inserted
                ' afterwards at index 0 pushes them down, so "Internal" always ends up first and
                ' becomes the default selection.
                If Session("SiteID") = dr("SiteID") Then 
                    Dim itemx as RadComboBoxItem = new RadComboBoxItem
                    itemx.Text = dr("SiteLocation").ToString
                    itemx.Value = dr("SiteID")
                    Sites.Items.Insert(i,itemx)
                    i = i + 1
                End If
    		Next
            dt.Dispose()
        End If	

        ' The internal entry is added whatever the caller's site is. Its value "0" is what
        ' Sites_SelectedIndexChanged tests to tell local access from remote-site access.
        Dim item1 as RadComboBoxItem = new RadComboBoxItem
        item1.Text = "Internal"
        item1.Value = "0"
        Sites.Items.Insert(0,item1)

        Sites.DataBind()
    End Sub

    ''' <summary>
    ''' Looks up the current folder by Session("PasswordListID") and caches its name in
    ''' Session("PasswordList"). If the query returns several rows, the last row's name is the one
    ''' kept. If it returns none, the method sets the same error context as Page_Load and redirects
    ''' to the not-found page.
    ''' </summary>
    Public Sub SetPasswordListOptions()

        Dim dt As DataTable = New DataTable
        Dim IDs As String() = {Session("PasswordListID")}
        dt = Passwordstate.PasswordList.QueryPasswordLists(IDs)

        If dt.Rows.Count = 0 Then
            System.Web.HttpContext.Current.Session("FunctionCall") = "Page = " + Page.Request.Url.AbsolutePath + ", Method = " + System.Reflection.MethodBase.GetCurrentMethod.Name
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else
    
            For Each dr as DataRow in dt.Rows
                Session("PasswordList") = dr("PasswordList")
            Next
        End If
        dt.Dispose()

    End Sub

    Protected Sub SearchButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SearchButton.Click

        ' Results are cleared and the status reset before every search. Without this, hits from an
        ' earlier search, possibly for another site or member type, would stay selectable.
        SearchResultsListBox.Items.Clear()
        StatusLabel.Text = "Status: "

        ' The radio list decides the search type. Any value other than "User" runs the security
        ' group search.
        If SearchForRadioButton.SelectedValue = "User" Then
            QueryUserAccounts("SearchResultsListBox")
        Else
            QuerySecurityGroups()
        End If

    End Sub

    ''' <summary>
    ''' Discards everything in the three staging lists. Nothing has been written yet, because grants
    ''' are only persisted by SaveButton.
    ''' </summary>
    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Response.Redirect("viewfolderpermissions.aspx")
    End Sub

    ''' <summary>
    ''' Fills the results list with user accounts. An empty search box does nothing at all, so the
    ''' "No user details found" status is not shown either. The argument must equal
    ''' "SearchResultsListBox" for the typed text to be used. Any other argument leaves DisplayName
    ''' empty, and an empty name is also what "*" maps to.
    ''' </summary>
    Public Sub QueryUserAccounts(strSearchResultsListBox as string)

        If Not SearchTextBox.Text = "" Then
    
            Dim DisplayName As String = ""
    
            Dim dt As DataTable = New DataTable
            Dim SiteFound as Boolean = false

            If strSearchResultsListBox = "SearchResultsListBox" Then
                ' A lone "*" is turned into an empty name, which the search treats as "return
                ' every user". Any other text, wildcards included, is passed through unchanged.
                If SearchTextBox.Text = "*" Then 
                    DisplayName = ""
                Else
                    DisplayName = SearchTextBox.Text
                End If
            End If
   
            ' Searches started from the administration area ignore the "restrict to common groups"
            ' session setting. Normal searches pass that setting as the second argument.
            If Session("NavigatedFromAdministration") = "True" Then
                dt = Passwordstate.User.SearchForUsers(DisplayName, false, false)
            Else
                dt = Passwordstate.User.SearchForUsers(DisplayName, Session("RestrictUserSearchToCommonGroups"), false)
            End If
    
            If dt.Rows.Count = 0 Then
                ' no record found
            Else
                For Each dr as DataRow in dt.Rows
                    ' Rows from other sites are dropped. SiteFound records whether at least one
                    ' row matched, so a search whose hits all belong to other sites still shows
                    ' the "not found" status.
                    If Sites.SelectedValue = dr("SiteID").ToString Then
                        SiteFound = true
                        ' The item's Value is the UserID, which SavePasswordListPermissions sends
                        ' as the member ID for "User Account" grants. The SiteID attribute is what
                        ' RevokeViewButton_Click compares against the current site.
                        Dim item1 as RadListBoxItem = new RadListBoxItem( dr("FirstName").ToString + " " + dr("Surname").ToString, dr("UserID").ToString)
                        item1.ImageUrl = "~/images/useraccount_12x12.png"
                        item1.ToolTip = dr("FirstName").ToString + " " + dr("Surname").ToString + " (" + dr("UserID").ToString + ")"
                        item1.Attributes.Add ("MemberType", "User Account") 
                        item1.Attributes.Add ("SiteID", dr("SiteID").ToString) 

                        ' When granting from the administration area with self-grant prevention
                        ' on, the caller's own account stays visible but disabled and greyed. It
                        ' therefore cannot be selected and moved into an access list.
                        If Session("NavigatedFromAdministration") = "True" AndAlso Session("PreventSecAdminPLPermissions") = "True" AndAlso dr("UserID").ToString = Session("UserID") Then
                            item1.Enabled = false
                            item1.ToolTip = "Disabled as you are not allowed to grant yourself access to Folders via the Administration Area"
                            item1.ForeColor = Drawing.Color.DarkGray
                            item1.BackColor = Drawing.Color.Transparent
                            item1.BorderColor = Drawing.Color.Transparent
                            item1.Font.Italic = true
                        End If

                        SearchResultsListBox.Items.Add(item1)
                    End If
                Next
            End If
            dt.Dispose()

            If SiteFound = false Then
                StatusLabel.Text = "Status: No user details found"
            End If

        End If
    End Sub
    
    ''' <summary>
    ''' Does the same as QueryUserAccounts for security groups, and always uses the search box text,
    ''' with "*" meaning all groups. Groups are told apart by the ADSecurityGroup column: the string
    ''' "True" marks an Active Directory group and anything else a local group. Each kind gets its
    ''' own icon and MemberType.
    ''' </summary>
    Public Sub QuerySecurityGroups()

        If Not SearchTextBox.Text = "" Then
    
            Dim SecurityGroupName As String = ""

            Dim dt As DataTable = New DataTable
            Dim SiteFound as Boolean = false

            If SearchTextBox.Text = "*" Then 
                SecurityGroupName = ""
            Else
                SecurityGroupName = SearchTextBox.Text
            End If
    
            If Session("NavigatedFromAdministration") = "True" Then
                dt = Passwordstate.SecurityGroup.SearchForSecurityGroups(SecurityGroupName, false)
            Else
                dt = Passwordstate.SecurityGroup.SearchForSecurityGroups(SecurityGroupName, Session("RestrictUserSearchToCommonGroups"))
            End If
    
            If dt.Rows.Count = 0 Then
                ' no record found
            Else
                For Each dr as DataRow in dt.Rows
                    If Sites.SelectedValue = dr("SiteID").ToString Then
                        SiteFound = true

                        Dim item1 as RadListBoxItem = new RadListBoxItem(dr("SecurityGroupName").ToString)
                        If dr("ADSecurityGroup").ToString = "True" Then 
                            item1.ImageUrl = "~/images/securitygroups_12x12.png"   
                            item1.ToolTip = "Active Directory Security Group"
                            item1.Attributes.Add ("MemberType", "Active Directory Security Group") 
                            ' The save step passes SecurityGroupID as the member ID for group
                            ' grants and passes the item's Value as the group name, so both
                            ' attributes must be present on every group item.
                            item1.Attributes.Add ("SecurityGroupID", dr("SecurityGroupID")) 
                        Else
                            item1.ImageUrl = "~/images/securitygroupslocal_12x12.png"   
                            item1.ToolTip = "Local Security Group"
                            item1.Attributes.Add ("MemberType", "Local Security Group") 
                            item1.Attributes.Add ("SecurityGroupID", dr("SecurityGroupID")) 
                        End If

                        ' A group is disabled only if the caller belongs to it. This costs one
                        ' membership query per matching row, so a "*" search on a large site makes
                        ' many database calls.
                        If Session("NavigatedFromAdministration") = "True" AndAlso Session("PreventSecAdminPLPermissions") = "True" Then
                            Dim IsMember as Boolean = Passwordstate.SecurityGroup.QueryIfUserExistsInSecurityGroupsMembership(dr("SecurityGroupID"), Session("UserID"))
                            If IsMember Then
                                item1.Enabled = false
                                item1.ToolTip = "Disabled as you are not allowed to grant yourself access to Folders via the Administration Area - you're a member of this Security Group"
                                item1.ForeColor = Drawing.Color.DarkGray
                                item1.BackColor = Drawing.Color.Transparent
                                item1.BorderColor = Drawing.Color.Transparent
                                item1.Font.Italic = true
                            End If
                        End If                        

                        ' SiteID is added for both group kinds, after the branch above, so revoke
                        ' logic can check it the same way it does for users.
                        item1.Attributes.Add ("SiteID", dr("SiteID").ToString) 
                        SearchResultsListBox.Items.Add(item1)
                    End If
                Next
            End If
            dt.Dispose()

            If SiteFound = false Then
                StatusLabel.Text = "Status: No Security Group found"
            End If

        End If
    End Sub


    ''' <summary>
    ''' Walks the results from last to first. For each selected entry it adds the results list's
    ''' current SelectedItem to the View list. The target is then sorted and its selection cleared,
    ''' so a later revoke only acts on items picked afterwards.
    ''' </summary>
    Protected Sub GrantViewButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrantViewButton.Click
        For i As Integer = SearchResultsListBox.Items.Count - 1 To 0 Step -1
            If SearchResultsListBox.Items(i).Selected = True Then
                ViewPasswordsAccessListBox.Items.Add(SearchResultsListBox.SelectedItem)
            End If
        Next
        ViewPasswordsAccessListBox.SortItems()
        ViewPasswordsAccessListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' Same as the View grant, but targets the Modify list. Sites_SelectedIndexChanged disables
    ''' this button while a remote site is selected.
    ''' </summary>
    Protected Sub GrantModifyButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrantModifyButton.Click
        For i As Integer = SearchResultsListBox.Items.Count - 1 To 0 Step -1
            If SearchResultsListBox.Items(i).Selected = True Then
                ModifyPasswordsAccessListBox.Items.Add(SearchResultsListBox.SelectedItem)
            End If
        Next
        ModifyPasswordsAccessListBox.SortItems()
        ModifyPasswordsAccessListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' Same as the View grant, but targets the Admin list. It is also disabled for remote sites, so
    ''' remote members can only be staged for View.
    ''' </summary>
    Protected Sub GrantListAdminButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrantListAdminButton.Click
        For i As Integer = SearchResultsListBox.Items.Count - 1 To 0 Step -1
            If SearchResultsListBox.Items(i).Selected = True Then
                ListAdminAccessListBox.Items.Add(SearchResultsListBox.SelectedItem)
            End If
        Next
        ListAdminAccessListBox.SortItems()
        ListAdminAccessListBox.ClearSelection()
    End Sub


    ''' <summary>
    ''' Revoking View returns an item to the results only if its SiteID attribute equals the site
    ''' now selected, because the results list is meant to hold hits for that site only. Items
    ''' staged under another site are removed outright instead, and the user has to search again to
    ''' get them back.
    ''' </summary>
    Protected Sub RevokeViewButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RevokeViewButton.Click
        For i As Integer = ViewPasswordsAccessListBox.Items.Count - 1 To 0 Step -1
            If ViewPasswordsAccessListBox.Items(i).Selected = True Then
                If ViewPasswordsAccessListBox.SelectedItem.Attributes("SiteID") = Sites.SelectedValue Then
                    SearchResultsListBox.Items.Add(ViewPasswordsAccessListBox.SelectedItem)
                Else 
                    ViewPasswordsAccessListBox.SelectedItem.Remove
                End If
            End If
        Next
        SearchResultsListBox.SortItems()
        SearchResultsListBox.ClearSelection()

    End Sub

    ''' <summary>
    ''' Moves selected Modify entries back to the results without any site check. Since Modify
    ''' grants can only be staged while the internal site is selected, these items belong to site
    ''' "0".
    ''' </summary>
    Protected Sub RevokeModifyButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RevokeModifyButton.Click
        For i As Integer = ModifyPasswordsAccessListBox.Items.Count - 1 To 0 Step -1
            If ModifyPasswordsAccessListBox.Items(i).Selected = True Then
                SearchResultsListBox.Items.Add(ModifyPasswordsAccessListBox.SelectedItem)
            End If
        Next
        SearchResultsListBox.SortItems()
        SearchResultsListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' Moves selected Admin entries back to the results, with the same reasoning as the Modify
    ''' revoke.
    ''' </summary>
    Protected Sub RevokeListAdminButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RevokeListAdminButton.Click
        For i As Integer = ListAdminAccessListBox.Items.Count - 1 To 0 Step -1
            If ListAdminAccessListBox.Items(i).Selected = True Then
                SearchResultsListBox.Items.Add(ListAdminAccessListBox.SelectedItem)
            End If
        Next
        SearchResultsListBox.SortItems()
        SearchResultsListBox.ClearSelection()
    End Sub

    ''' <summary>
    ''' Persists the staged grants and then goes back to the permissions overview. Any "access
    ''' already exists" message travels through the session, not on this page.
    ''' </summary>
    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        SavePasswordListPermissions()
        Response.Redirect("viewfolderpermissions.aspx")
    End Sub

    ''' <summary>
    ''' Persists the three staging lists in the order View, Modify, Admin, with permission codes
    ''' "V", "M" and "A". A member staged in more than one list is therefore granted once per list,
    ''' in that order. Each item is routed by its MemberType attribute. Items with any other
    ''' MemberType are skipped without error.
    ''' </summary>
    Public Sub SavePasswordListPermissions()
    
        ' Collects an HTML line for every member whose grant reported existing access. Example:
        ' user "Ann Lee" already on the folder adds "User: Ann Lee<br />".
        Dim ExistingAccess As String = ""
		Dim ExistingTracking As String = ""

		' View Permissions first
        Dim i, j, k As Integer   
        For i = ViewPasswordsAccessListBox.Items.Count - 1 To 0 Step -1

            Dim MemberType As String = ViewPasswordsAccessListBox.Items(i).Attributes("MemberType")
            If MemberType = "User Account" Then
                ' Per the alert text built below, a True result means access already existed and
                ' the grant was not made. Only a False result, meaning a new grant, may be
                ' propagated to nested folders and lists, and only when
                ' Session("PropagatePermissions") is "True".
                If Passwordstate.PasswordList.GrantFolderAccess("User Account", ViewPasswordsAccessListBox.Items(i).Value, Session("PasswordListID"), Session("PasswordList"), "", "V", ExistingTracking, AccessNotes.Text) = True Then
                    ExistingAccess += "User: " + ViewPasswordsAccessListBox.Items(i).Text + "<br />"
                ElseIf Session("PropagatePermissions") = "True"
                    PropagateFolderPermissions("User Account", ViewPasswordsAccessListBox.Items(i).Value, "", "V")
                End If
            ElseIf MemberType = "Active Directory Security Group" Then
                ' For groups, the member ID comes from the SecurityGroupID attribute and the item
                ' Value is passed as the group name. Users pass an empty name instead.
                If Passwordstate.PasswordList.GrantFolderAccess("Active Directory Security Group", ViewPasswordsAccessListBox.Items(i).Attributes("SecurityGroupID"), Session("PasswordListID"), Session("PasswordList"), ViewPasswordsAccessListBox.Items(i).Value, "V", ExistingTracking, AccessNotes.Text) = True Then
                    ExistingAccess += "Active Directory Security Group: " + ViewPasswordsAccessListBox.Items(i).Text + "<br />"
                ElseIf Session("PropagatePermissions") = "True"
                    PropagateFolderPermissions("Active Directory Security Group", ViewPasswordsAccessListBox.Items(i).Attributes("SecurityGroupID"), ViewPasswordsAccessListBox.Items(i).Value, "V")
                End If
            ElseIf MemberType = "Local Security Group" Then
                If Passwordstate.PasswordList.GrantFolderAccess("Local Security Group", ViewPasswordsAccessListBox.Items(i).Attributes("SecurityGroupID"), Session("PasswordListID"), Session("PasswordList"), ViewPasswordsAccessListBox.Items(i).Value, "V", ExistingTracking, AccessNotes.Text) = True Then
                    ExistingAccess += "Local Security Group: " + ViewPasswordsAccessListBox.Items(i).Text + "<br />"
                ElseIf Session("PropagatePermissions") = "True"
                    PropagateFolderPermissions("Local Security Group", ViewPasswordsAccessListBox.Items(i).Attributes("SecurityGroupID"), ViewPasswordsAccessListBox.Items(i).Value, "V")
                End If
            End If
        Next

        ' Modify Permissions next
        For j = ModifyPasswordsAccessListBox.Items.Count - 1 To 0 Step -1

            Dim MemberType As String = ModifyPasswordsAccessListBox.Items(j).Attributes("MemberType")
            If MemberType = "User Account" Then
                ' The Modify list follows the View pattern exactly, but passes "M". Any change to
                ' argument order or routing has to be made in all three loops to keep them
                ' consistent.
                If Passwordstate.PasswordList.GrantFolderAccess("User Account", ModifyPasswordsAccessListBox.Items(j).Value, Session("PasswordListID"), Session("PasswordList"), "", "M", ExistingTracking, AccessNotes.Text) = True Then
                    ExistingAccess += "User: " + ModifyPasswordsAccessListBox.Items(j).Text + "<br />"
                ElseIf Session("PropagatePermissions") = "True"
                    PropagateFolderPermissions("User Account", ModifyPasswordsAccessListBox.Items(j).Value, "", "M")
                End If
            ElseIf MemberType = "Active Directory Security Group" Then
                If Passwordstate.PasswordList.GrantFolderAccess("Active Directory Security Group", ModifyPasswordsAccessListBox.Items(j).Attributes("SecurityGroupID"), Session("PasswordListID"), Session("PasswordList"), ModifyPasswordsAccessListBox.Items(j).Value, "M", ExistingTracking, AccessNotes.Text) = True Then
                    ExistingAccess += "Active Directory Security Group: " + ModifyPasswordsAccessListBox.Items(j).Text + "<br />"
                ElseIf Session("PropagatePermissions") = "True"
                    PropagateFolderPermissions("Active Directory Security Group", ModifyPasswordsAccessListBox.Items(j).Attributes("SecurityGroupID"), ModifyPasswordsAccessListBox.Items(j).Value, "M")
                End If
            ElseIf MemberType = "Local Security Group" Then
                If Passwordstate.PasswordList.GrantFolderAccess("Local Security Group", ModifyPasswordsAccessListBox.Items(j).Attributes("SecurityGroupID"), Session("PasswordListID"), Session("PasswordList"), ModifyPasswordsAccessListBox.Items(j).Value, "M", ExistingTracking, AccessNotes.Text) = True Then
                    ExistingAccess += "Local Security Group: " + ModifyPasswordsAccessListBox.Items(j).Text + "<br />"
                ElseIf Session("PropagatePermissions") = "True"
                    PropagateFolderPermissions("Local Security Group", ModifyPasswordsAccessListBox.Items(j).Attributes("SecurityGroupID"), ModifyPasswordsAccessListBox.Items(j).Value, "M")
                End If
            End If
        Next

        ' Admin Permissions next
        For k = ListAdminAccessListBox.Items.Count - 1 To 0 Step -1

            Dim MemberType As String = ListAdminAccessListBox.Items(k).Attributes("MemberType")
            If MemberType = "User Account" Then
                ' Admin grants use "A", the same code Page_Load demands of the caller before the
                ' page can be used at all.
                If Passwordstate.PasswordList.GrantFolderAccess("User Account", ListAdminAccessListBox.Items(k).Value, Session("PasswordListID"), Session("PasswordList"), "", "A", ExistingTracking, AccessNotes.Text) = True Then
                    ExistingAccess += "User: " + ListAdminAccessListBox.Items(k).Text + "<br />"
                ElseIf Session("PropagatePermissions") = "True"
                    PropagateFolderPermissions("User Account", ListAdminAccessListBox.Items(k).Value, "", "A")
                End If
            ElseIf MemberType = "Active Directory Security Group" Then
                If Passwordstate.PasswordList.GrantFolderAccess("Active Directory Security Group", ListAdminAccessListBox.Items(k).Attributes("SecurityGroupID"), Session("PasswordListID"), Session("PasswordList"), ListAdminAccessListBox.Items(k).Value, "A", ExistingTracking, AccessNotes.Text) = True Then
                    ExistingAccess += "Active Directory Security Group: " + ListAdminAccessListBox.Items(k).Text + "<br />"
                ElseIf Session("PropagatePermissions") = "True"
                    PropagateFolderPermissions("Active Directory Security Group", ListAdminAccessListBox.Items(k).Attributes("SecurityGroupID"), ListAdminAccessListBox.Items(k).Value, "A")
                End If
            ElseIf MemberType = "Local Security Group" Then
                If Passwordstate.PasswordList.GrantFolderAccess("Local Security Group", ListAdminAccessListBox.Items(k).Attributes("SecurityGroupID"), Session("PasswordListID"), Session("PasswordList"), ListAdminAccessListBox.Items(k).Value, "A", ExistingTracking, AccessNotes.Text) = True Then
                    ExistingAccess += "Local Security Group: " + ListAdminAccessListBox.Items(k).Text + "<br />"
                ElseIf Session("PropagatePermissions") = "True"
                    PropagateFolderPermissions("Local Security Group", ListAdminAccessListBox.Items(k).Attributes("SecurityGroupID"), ListAdminAccessListBox.Items(k).Value, "A")
                End If
            End If
        Next

        ' The alert is stored only when at least one member already had access. The redirect
        ' target is expected to read Session("AccessExistsAlert") and show it, because this page
        ' is left right after saving.
        If ExistingAccess <> "" Then
            Dim AlertMessage as string = ""
            AlertMessage = "Please be aware the following requests for access were not processed as access already exists for the Password Folder: <br /><br />"
            AlertMessage += ExistingAccess
            AlertMessage += "<br />Please modify existing access instead of trying to add new access."
            Session("AccessExistsAlert") = AlertMessage
        End If

    End Sub

    ''' <summary>
    ''' Copies one new grant down the folder's nested tree. It queries the nodes under
    ''' Session("PasswordListID") and skips the row for that folder itself, which was just granted
    ''' directly. Each other row gets a folder grant if its Folder column is "True", otherwise a
    ''' list grant. An unknown MemberType grants nothing.
    ''' </summary>
    Public Sub PropagateFolderPermissions(MemberType as string, IDValue as string, SecurityGroupName As string, Permission as string)

        Dim dt As DataTable = New DataTable
        dt = Passwordstate.PasswordList.CFP_QueryNestedNodesToProcess(Session("PasswordListID"), "")
 
        For Each dr As DataRow in dt.Rows
            If dr("PasswordListID") <> Session("PasswordListID") Then
 
                If dr("Folder").ToString = "True" Then
             
                    ' check to see if folder permissions are being set
                    Select Case MemberType
                        Case "User Account"
                            ' Propagated folder grants pass empty strings for both of the last two
                            ' arguments, so AccessNotes is not copied to nested folders.
                            Passwordstate.PasswordList.CFP_GrantFolderAccess("User Account", IDValue, dr("PasswordListID"), dr("PasswordList"), "", Permission, "", "")
                        Case "Active Directory Security Group"
                            Passwordstate.PasswordList.CFP_GrantFolderAccess("Active Directory Security Group", IDValue, dr("PasswordListID"), dr("PasswordList"), SecurityGroupName, Permission, "","")
                        Case "Local Security Group"
                            Passwordstate.PasswordList.CFP_GrantFolderAccess("Local Security Group", IDValue, dr("PasswordListID"), dr("PasswordList"), SecurityGroupName, Permission, "","")
                    End Select
         
                Else
         
                    ' then this must be a Password List
                    Select Case MemberType
                        Case "User Account"
                            ' Password list grants take one more argument: the session's default
                            ' mobile access setting, read through HttpContext. Every nested list
                            ' therefore gets the same mobile default whichever member type is
                            ' granted.
                            Passwordstate.PasswordList.CFP_GrantListAccess("User Account", IDValue, dr("PasswordListID"), dr("PasswordList"), "", Permission, "","", System.Web.HttpContext.Current.Session("MobileAccessPermissionsDefault"))
                        Case "Active Directory Security Group"
                            Passwordstate.PasswordList.CFP_GrantListAccess("Active Directory Security Group", IDValue, dr("PasswordListID"), dr("PasswordList"), SecurityGroupName, Permission, "","", System.Web.HttpContext.Current.Session("MobileAccessPermissionsDefault"))
                        Case "Local Security Group"
                            Passwordstate.PasswordList.CFP_GrantListAccess("Local Security Group", IDValue, dr("PasswordListID"), dr("PasswordList"), SecurityGroupName, Permission, "","", System.Web.HttpContext.Current.Session("MobileAccessPermissionsDefault"))
                    End Select     
                End If
     
            End If
        Next                  

        dt.Dispose()

    End Sub

    ''' <summary>
    ''' Changing between user and group search clears stale results. "View members" applies only to
    ''' groups, so it is disabled and shown with the grey icon when "User" is chosen.
    ''' </summary>
    Protected Sub SearchForRadioButton_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles SearchForRadioButton.SelectedIndexChanged
        SearchResultsListBox.Items.Clear()
        If SearchForRadioButton.SelectedValue = "User" Then
            ViewDetailsButton.Enabled = false
            ViewDetailsButton.ImageUrl = "~/images/grey-view-members-16.png" 
        Else
            ViewDetailsButton.Enabled = true
            ViewDetailsButton.ImageUrl = "~/images/black-view-members-16.png"
        End If
    End Sub

    ''' <summary>
    ''' Stores the selected group's ID in the session for later use. With no selection this does
    ''' nothing. A user item has no SecurityGroupID attribute, so selecting one would store whatever
    ''' that missing attribute returns.
    ''' </summary>
    Protected Sub ViewDetailsButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ViewDetailsButton.Click
        If SearchResultsListBox.SelectedItem IsNot Nothing Then
            Session("SecurityGroupID") = SearchResultsListBox.SelectedItem.Attributes("SecurityGroupID")   
        End If
    End Sub

    ''' <summary>
    ''' Switching site clears the results, because they were filtered on the old site. A remote site
    ''' (any value other than "0") disables the Modify and Admin grant and revoke buttons and
    ''' explains why in their tooltips. Selecting "Internal" turns them back on and clears the
    ''' tooltips.
    ''' </summary>
    Private Sub Sites_SelectedIndexChanged(ByVal sender As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs) Handles Sites.SelectedIndexChanged
        SearchResultsListBox.Items.Clear()

        If Sites.SelectedValue <> "0" Then
            GrantModifyButton.Enabled = false
            GrantModifyButton.ToolTip = "Remote Site Location Users are only allowed View access."
            GrantListAdminButton.Enabled = false
            GrantListAdminButton.ToolTip = "Remote Site Location Users are only allowed View access."

            RevokeModifyButton.Enabled = false
            RevokeModifyButton.ToolTip = "Remote Site Location Users are only allowed View access."
            RevokeListAdminButton.Enabled = false
            RevokeListAdminButton.ToolTip = "Remote Site Location Users are only allowed View access."           
        Else
            GrantModifyButton.Enabled = true
            GrantModifyButton.ToolTip = ""
            GrantListAdminButton.Enabled = true
            GrantListAdminButton.ToolTip = ""

            RevokeModifyButton.Enabled = true
            RevokeModifyButton.ToolTip = ""
            RevokeListAdminButton.Enabled = true
            RevokeListAdminButton.ToolTip = ""            
        End If
    End Sub
End Class
