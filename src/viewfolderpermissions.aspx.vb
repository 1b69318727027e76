Public Class passwords_shared_viewfolderpermissions
    Inherits System.Web.UI.Page

    Protected WithEvents AlertLabel As System.Web.UI.WebControls.Label
    Protected WithEvents PermissionsGrid As System.Web.UI.WebControls.GridView

    ' Shows the folder's permissions, and once the alert that Save left of members who already had access.
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Passwordstate.Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
        AlertLabel.Text = Session("AccessExistsAlert")
        Session.Remove("AccessExistsAlert")
        PermissionsGrid.DataSource = Passwordstate.PasswordList.QueryFolderPermissions(Session("PasswordListID"))
        PermissionsGrid.DataBind()
    End Sub

End Class
