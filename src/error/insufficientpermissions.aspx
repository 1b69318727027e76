<%@ Page Title="" Language="VB" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head>
<title>Insufficient Permissions</title>
<%= Passwordstate.Common.ReturnCSSStyling() %>
</head>
<body>
    <div class="title">Insufficient Permissions</div>
    <p>You do not have the permissions needed for what was asked.</p>
</body>
</html>
