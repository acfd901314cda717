<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SearchMaterials.aspx.vb" Inherits="Inventory_SearchMaterials" %>
<!DOCTYPE html>
<html>
<head>
    <title>Search materials</title>
    <script type="text/javascript">function pick(u){ if (window.opener) { window.opener.location = u; window.close(); } else { location = u; } }</script>
</head>
<body>
    <form id="form1" runat="server">
        <h3>Materials</h3>
        Code or name: <asp:TextBox ID="txtSearch" runat="server" />
        <asp:Button ID="btnSearch" runat="server" Text="Search" />
        <asp:Literal ID="ltResult" runat="server" />
    </form>
</body>
</html>
