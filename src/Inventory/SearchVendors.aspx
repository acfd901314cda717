<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SearchVendors.aspx.vb" Inherits="Inventory_SearchVendors" %>
<!DOCTYPE html>
<html>
<head>
    <title>Search vendors</title>
    <script type="text/javascript">function pick(u){ if (window.opener) { window.opener.location = u; window.close(); } else { location = u; } }</script>
</head>
<body>
    <form id="form1" runat="server">
        <h3>Vendors</h3>
        Group, code or name: <asp:TextBox ID="txtSearch" runat="server" />
        <asp:Button ID="btnSearch" runat="server" Text="Search" />
        <asp:Literal ID="ltResult" runat="server" />
    </form>
</body>
</html>
