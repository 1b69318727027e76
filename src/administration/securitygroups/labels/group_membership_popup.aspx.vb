''' <summary>
''' Binds to a grid the full name and UserID of each member of the security group whose name is
''' given as the query-string value s.
''' </summary>
Public Class administration_securitygroups_labels_group_membership_popup
    Inherits System.Web.UI.Page

    Protected WithEvents MembersGrid As System.Web.UI.WebControls.GridView

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MembersGrid.DataSource = Passwordstate.SecurityGroup.QuerySecurityGroupMembers(Request.QueryString("s"))
        MembersGrid.DataBind()
    End Sub

End Class
