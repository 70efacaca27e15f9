<%@ Page Language="VB" %>
<%-- Shows the access request that the search page's row menu put into the session. --%>
<!DOCTYPE html>
<html>
<body>
    <p>Password List: <%= HttpUtility.HtmlEncode(Session("PasswordList")) %></p>
    <p>Request: <%= If(Session("RA_PasswordID") = "0", "the whole list", HttpUtility.HtmlEncode(Session("RA_Title") & " - " & Session("RA_Description"))) %></p>
    <p>Permissions: <%= If(Session("RA_Permissions") = "M", "Modify (M)", "View (V)") %></p>
</body>
</html>
