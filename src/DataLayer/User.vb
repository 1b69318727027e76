Namespace Passwordstate

    Public Class User

        ' Users whose name or UserID contains the text; with RestrictToCommonGroups, only those who share a security group with the signed-in user.
        Public Shared Function SearchForUsers(ByVal DisplayName As String, ByVal RestrictToCommonGroups As Boolean, ByVal Reserved As Boolean) As DataTable
            Return Common.Query("SELECT UserID, FirstName, Surname, SiteID FROM Users " &
                "WHERE (FirstName LIKE @p0 OR Surname LIKE @p0 OR FirstName || ' ' || Surname LIKE @p0 OR UserID LIKE @p0) " &
                "AND (@p1 = 0 OR UserID IN (SELECT Members.UserID FROM SecurityGroupMembers Members JOIN SecurityGroupMembers Own " &
                "ON Own.SecurityGroupID = Members.SecurityGroupID WHERE Own.UserID = @p2)) ORDER BY FirstName, Surname",
                "%" & DisplayName & "%", RestrictToCommonGroups, Common.SignedInUserID)
        End Function

    End Class

End Namespace
