<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="DocumentTemplateApplyToShop.aspx.vb" Inherits="Inventory_DocumentTemplateApplyToShop" %>
<!DOCTYPE html>
<html>
<head>
    <title>Apply template to other inventories</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>Apply template to other inventories</h3>
        <p>Template: <asp:Label ID="lblTemplateCode" runat="server" /> <asp:Label ID="lblTemplateName" runat="server" /></p>
        <asp:CheckBoxList ID="cblShops" runat="server" />
        <asp:Button ID="btnApply" runat="server" Text="Apply" />
        <input type="button" value="Close" onclick="window.close();" />
        <p><asp:Label ID="lblMessage" runat="server" /></p>
    </form>
</body>
</html>
