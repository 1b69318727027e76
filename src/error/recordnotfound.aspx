<%@ Page Title="" Language="VB" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head>
<title>Record Not Found</title>
<%= Passwordstate.Common.ReturnCSSStyling() %>
</head>
<body>
    <div class="title">Record Not Found</div>
    <p>The record that was asked for could not be found.</p>
    <p><%= HttpUtility.HtmlEncode(Session("FunctionCall")) %></p>
</body>
</html>
