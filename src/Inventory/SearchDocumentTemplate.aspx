<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="SearchDocumentTemplate.aspx.vb" Inherits="Inventory_SearchDocumentTemplate" %>
<!DOCTYPE html>
<html>
<head>
    <title>Search document templates</title>
    <script type="text/javascript">function pick(u){ if (window.opener) { window.opener.location = u; window.close(); } else { location = u; } }</script>
</head>
<body>
    <form id="form1" runat="server">
        <h3>Document templates</h3>
        Code or name: <asp:TextBox ID="txtSearch" runat="server" />
        <asp:Button ID="btnSearch" runat="server" Text="Search" />
        <asp:Literal ID="ltResult" runat="server" />
    </form>
</body>
</html>
