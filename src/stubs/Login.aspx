<%-- A stand-in for the hospital system's sign-in page, which is not part of this project: any user ID signs in, with no password. --%>
<%@ Page AutoEventWireup="false" Inherits="Login" %>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        <label for="txtUserID">User ID</label>
        <input type="text" id="txtUserID" runat="server" />
        <button id="btnLogin" runat="server">Sign in</button>
        <div id="lblMessage" runat="server"></div>
    </form>
</body>
</html>
