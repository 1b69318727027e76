<%@ Page Title="" Language="VB" AutoEventWireup="false" CodeBehind="viewfolderpermissions.aspx.vb" Inherits="passwords_shared_viewfolderpermissions" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
<title>Folder Permissions</title>
<%= Passwordstate.Common.ReturnCSSStyling() %>
</head>
<body>
    <form id="form1" runat="server">
    <div class="title"><asp:Image ID="Image2" runat="server" ImageUrl="~/images/black-user-accounts-16.png" ImageAlign="Baseline" />&nbsp;&nbsp;Folder Permissions</div>
    <p>Permissions of the <strong>'<%= HttpUtility.HtmlEncode(Session("PasswordList"))%>'</strong> Folder.</p>
    <p><asp:Label ID="AlertLabel" runat="server" ForeColor="DarkRed" /></p>
    <asp:GridView ID="PermissionsGrid" runat="server" CellPadding="4" EmptyDataText="No permissions." />
    <p><a href="addfolderpermissions.aspx">Grant New Permissions</a></p>
    </form>
</body>
</html>
