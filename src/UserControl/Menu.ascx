<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="Menu.ascx.vb" Inherits="UserControl_Menu" %>
<div style="background:#246;color:#fff;padding:4px 8px;font-weight:bold">Inventory</div>
