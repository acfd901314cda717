<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="Footer.ascx.vb" Inherits="UserControl_Footer" %>
<div style="border-top:1px solid #999;margin-top:8px;padding:4px 8px;color:#666;font-size:small">Inventory</div>
