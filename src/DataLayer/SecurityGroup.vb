Namespace Passwordstate

    ''' <summary>
    ''' Each method runs one parameterised query through Common.Query.
    ''' </summary>
    Public Class SecurityGroup

        ' Groups whose name contains the text; with RestrictToCommonGroups, only the signed-in user's own groups.
        Public Shared Function SearchForSecurityGroups(ByVal SecurityGroupName As String, ByVal RestrictToCommonGroups As Boolean) As DataTable
            ' The search text is wrapped in % on both sides, so any % or _ it contains also acts
            ' as a wildcard. The Boolean is bound as @p1, so @p1 = 0 lets every group through when
            ' RestrictToCommonGroups is False.
            Return Common.Query("SELECT SecurityGroupID, SecurityGroupName, ADSecurityGroup, SiteID FROM SecurityGroups WHERE SecurityGroupName LIKE @p0 " &
                "AND (@p1 = 0 OR SecurityGroupID IN (SELECT SecurityGroupID FROM SecurityGroupMembers WHERE UserID = @p2)) ORDER BY SecurityGroupName",
                "%" & SecurityGroupName & "%", RestrictToCommonGroups, Common.SignedInUserID)
        End Function

        Public Shared Function QueryIfUserExistsInSecurityGroupsMembership(ByVal SecurityGroupID As String, ByVal UserID As String) As Boolean
            ' Answers True as soon as at least one membership row links the group and the user.
            Return Common.Query("SELECT 1 FROM SecurityGroupMembers WHERE SecurityGroupID = @p0 AND UserID = @p1", SecurityGroupID, UserID).Rows.Count > 0
        End Function

        Public Shared Function QuerySecurityGroupMembers(ByVal SecurityGroupName As String) As DataTable
            ' Matches the group by name rather than by ID, so groups that share a name have their
            ' members listed together. Users appear sorted by "FirstName Surname".
            Return Common.Query("SELECT Users.FirstName || ' ' || Users.Surname AS Name, Users.UserID FROM SecurityGroups " &
                "JOIN SecurityGroupMembers ON SecurityGroupMembers.SecurityGroupID = SecurityGroups.SecurityGroupID " &
                "JOIN Users ON Users.UserID = SecurityGroupMembers.UserID WHERE SecurityGroupName = @p0 ORDER BY Name", SecurityGroupName)
        End Function

    End Class

End Namespace
