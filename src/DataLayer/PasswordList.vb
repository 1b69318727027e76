Namespace Passwordstate

    Public Class PasswordList

        ''' <summary>
        ''' {"1","3"} is joined to "1,3", so the row with ID 3 matches, because ",1,3," contains
        ''' ",3,"; the row with ID 13 does not, since ",13," is not in it. An empty array joins to
        ''' "", and no ordinary ID matches that, so no rows come back.
        ''' </summary>
        Public Shared Function QueryPasswordLists(ByVal IDs As String()) As DataTable
            Return Common.Query("SELECT PasswordListID, PasswordList, Folder FROM PasswordLists WHERE " & Common.InIDs("PasswordListID", "@p0"), String.Join(",", IDs))
        End Function

        ' A row per list that the signed-in user can reach, with the highest of the user's own permissions and those of the user's groups ('A' < 'M' < 'V').
        Public Shared Function QueryPasswordListAccess(ByVal IDs As String()) As DataTable
            ' MIN chooses per list because the codes sort alphabetically, so MIN picks the
            ' strongest code among the user's own rows and the rows of every group the user
            ' belongs to. @p1 appears twice but is bound once to the signed-in user. A listed ID
            ' for which neither the user nor any of their groups has a row gives no row at all.
            Return Common.Query("SELECT PasswordListID, MIN(Permissions) AS Permissions FROM Permissions WHERE " & Common.InIDs("PasswordListID", "@p0") &
                " AND (UserID = @p1 OR SecurityGroupID IN (SELECT SecurityGroupID FROM SecurityGroupMembers WHERE UserID = @p1)) GROUP BY PasswordListID",
                String.Join(",", IDs), Common.SignedInUserID)
        End Function

        ' From the Administration area every existing list can be administered.
        Public Shared Function QueryPasswordListAccess_Admin(ByVal IDs As String()) As DataTable
            ' The signed-in user is not consulted here; each listed ID that exists in
            ' PasswordLists comes back with 'A', and IDs with no list give no row.
            Return Common.Query("SELECT PasswordListID, 'A' AS Permissions FROM PasswordLists WHERE " & Common.InIDs("PasswordListID", "@p0"), String.Join(",", IDs))
        End Function

        ' True, writing nothing, when the member already has a permission on the folder; else stores the permission and answers False.
        Public Shared Function GrantFolderAccess(ByVal MemberType As String, ByVal IDValue As String, ByVal PasswordListID As String, ByVal PasswordList As String,
                ByVal SecurityGroupName As String, ByVal Permission As String, ByVal Tracking As String, ByVal Reason As String) As Boolean
            ' Folders pass no mobile-access value, so folder rows are written without one, unlike
            ' those written through CFP_GrantListAccess.
            Return Grant(MemberType, IDValue, PasswordListID, Permission, Reason, Nothing)
        End Function

        Public Shared Function CFP_GrantFolderAccess(ByVal MemberType As String, ByVal IDValue As String, ByVal PasswordListID As String, ByVal PasswordList As String,
                ByVal SecurityGroupName As String, ByVal Permission As String, ByVal Tracking As String, ByVal Reason As String) As Boolean
            ' Delegates straight to GrantFolderAccess, so it returns the same True for existing
            ' access and False after an insert.
            Return GrantFolderAccess(MemberType, IDValue, PasswordListID, PasswordList, SecurityGroupName, Permission, Tracking, Reason)
        End Function

        Public Shared Function CFP_GrantListAccess(ByVal MemberType As String, ByVal IDValue As String, ByVal PasswordListID As String, ByVal PasswordList As String,
                ByVal SecurityGroupName As String, ByVal Permission As String, ByVal Tracking As String, ByVal Reason As String, ByVal MobileAccess As Object) As Boolean
            ' The comparison is late-bound on an Object. "True" gives True, which is stored as 1.
            ' "False", any other text, or Nothing (compared as "") gives False.
            Return Grant(MemberType, IDValue, PasswordListID, Permission, Reason, MobileAccess = "True")
        End Function

        ''' <summary>
        ''' Looks up existing access, then inserts. It returns True without touching the row when
        ''' the member already has any permission on the list, even at a different level. It returns
        ''' False once a new row is written.
        ''' </summary>
        Private Shared Function Grant(ByVal MemberType As String, ByVal IDValue As String, ByVal PasswordListID As String, ByVal Permission As String,
                ByVal Reason As String, ByVal MobileAccess As Object) As Boolean
            ' Any MemberType other than "User Account" is stored against SecurityGroupID.
            Dim MemberColumn As String = If(MemberType = "User Account", "UserID", "SecurityGroupID")
            ' Only the column named by MemberColumn is compared. This check matches a row for this
            ' member alone and ignores the permissions of their groups.
            If Common.Query("SELECT 1 FROM Permissions WHERE PasswordListID = @p0 AND " & MemberColumn & " = @p1", PasswordListID, IDValue).Rows.Count > 0 Then
                Return True
            End If
            Common.Query("INSERT INTO Permissions (PasswordListID, " & MemberColumn & ", Permissions, Reason, MobileAccess) VALUES (@p0, @p1, @p2, @p3, @p4)",
                PasswordListID, IDValue, Permission, Reason, MobileAccess)
            Return False
        End Function

        ' The folder and every folder and list below it.
        Public Shared Function CFP_QueryNestedNodesToProcess(ByVal PasswordListID As String, ByVal Reserved As String) As DataTable
            ' The recursive part starts from the row with the given ID and repeatedly adds the
            ' rows whose ParentID is a node already found, so the result holds the folder itself
            ' plus all of its descendants. An ID with no row gives an empty table.
            Return Common.Query("WITH RECURSIVE Nodes(PasswordListID) AS (SELECT PasswordListID FROM PasswordLists WHERE PasswordListID = @p0 " &
                "UNION ALL SELECT PasswordLists.PasswordListID FROM PasswordLists JOIN Nodes ON PasswordLists.ParentID = Nodes.PasswordListID) " &
                "SELECT PasswordLists.PasswordListID, PasswordList, Folder FROM PasswordLists JOIN Nodes USING (PasswordListID)", PasswordListID)
        End Function

        ' The folder's permissions, a row a member, for viewfolderpermissions.aspx.
        Public Shared Function QueryFolderPermissions(ByVal PasswordListID As String) As DataTable
            ' For a group row the Users join is null, and || with null gives null in SQLite, so
            ' COALESCE falls back to SecurityGroupName. Codes other than 'A' and 'M' are shown as
            ' View. Rows are ordered by the displayed name.
            Return Common.Query("SELECT COALESCE(Users.FirstName || ' ' || Users.Surname, SecurityGroupName) AS Name, " &
                "CASE WHEN Permissions.UserID IS NOT NULL THEN 'User Account' WHEN ADSecurityGroup THEN 'Active Directory Security Group' ELSE 'Local Security Group' END AS [Member Type], " &
                "CASE Permissions WHEN 'A' THEN 'Administrator' WHEN 'M' THEN 'Modify' ELSE 'View' END AS Permission, Reason AS [Reason for Access] " &
                "FROM Permissions LEFT JOIN Users ON Users.UserID = Permissions.UserID LEFT JOIN SecurityGroups ON SecurityGroups.SecurityGroupID = Permissions.SecurityGroupID " &
                "WHERE PasswordListID = @p0 ORDER BY Name", PasswordListID)
        End Function

    End Class

End Namespace
