<%@ Page Title="" Language="VB" AutoEventWireup="false" CodeBehind="group_membership_popup.aspx.vb" Inherits="administration_securitygroups_labels_group_membership_popup" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
<title>Security Group Membership</title>
<%= Passwordstate.Common.ReturnCSSStyling() %>
</head>
<body>
    <form id="form1" runat="server">
    <div class="title">Members of '<%= HttpUtility.HtmlEncode(Request.QueryString("s")) %>'</div>
    <asp:GridView ID="MembersGrid" runat="server" CellPadding="4" EmptyDataText="This Security Group has no members." />
    </form>
</body>
</html>
