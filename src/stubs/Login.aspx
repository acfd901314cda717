<%-- Stand-in for the shop system's sign-in service, which this project does not rebuild. --%>
<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Login.aspx.vb" Inherits="stubs_Login" %>
<!DOCTYPE html>
<html>
<head>
    <title>Sign in</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="lbStatus" runat="server" />
        <p>Name: <asp:TextBox ID="txtUserName" runat="server" />
        <asp:Button ID="btnLogin" runat="server" Text="Sign in" /></p>
    </form>
</body>
</html>
