<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Login.aspx.vb" Inherits="Login" %>
<%-- Stand-in for the hospital system's sign-in, which is not part of this page: it checks the user and sets
     the session values (HoCode, UserCode, UserName) that the sample-collection page reads. --%>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Sign in</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>Sign in</h3>
        <p><label>Hospital code <input type="text" id="txtHoCode" runat="server" value="H01" /></label></p>
        <p><label>User name <input type="text" id="txtUserName" runat="server" /></label></p>
        <p><label>Password <input type="password" id="txtPassword" runat="server" /></label></p>
        <input type="submit" id="btnLogin" runat="server" value="Sign in" />
        <p id="divMessage" runat="server" class="Message"></p>
    </form>
</body>
</html>
