<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="DocumentTemplate.aspx.vb" Inherits="Inventory_DocumentTemplate" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/UserControl/Menu.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/UserControl/Footer.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <title>Document Template</title>
    <style type="text/css">
        body { font-family: sans-serif; font-size: 13px; margin: 0; }
        table { border-collapse: collapse; }
        .grid th, .grid td, .head th, .head td { border: 1px solid #ccc; padding: 2px 4px; }
        .grid th, .head th { background: #eee; text-align: left; }
        .row0 { background: #fff; } .row1 { background: #f4f7fb; }
        .bar { margin: 6px 0; }
    </style>
    <script type="text/javascript">
        document.addEventListener('click', function (e) {
            if (e.target.id != 'chks_11') return;
            var l = document.querySelectorAll('input.chks_12');
            for (var i = 0; i < l.length; i++) l[i].checked = e.target.checked;
        });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <uc:Menu ID="menu" runat="server" />
        <div style="padding: 4px 8px;">
        <div id="xHeader" runat="server"><h3><asp:Label ID="lt" runat="server" /></h3></div>
        <div class="bar">
            <button id="btnCreateDocument" runat="server" type="button"></button>
            <button id="btnBackToDocument" runat="server" type="button" CausesValidation="false"></button>
            <button id="btnSeachDocument" runat="server" type="button" CausesValidation="false"></button>
            <button id="btnSave" runat="server" type="button"></button>
            <button id="btnTemplate" runat="server" type="button" CausesValidation="false">Template</button>
            <button id="btnAppove" runat="server" type="button" CausesValidation="false">Approve</button>
            <button id="btnCancelDocment" runat="server" type="button" CausesValidation="false"></button>
            <button id="btnPreview" runat="server" type="button" CausesValidation="false">Preview</button>
            <button id="btnPrint" runat="server" type="button" CausesValidation="false">Print</button>
            <button id="btnApplyToShop" runat="server" type="button" CausesValidation="false"></button>
            <button id="btnReload" runat="server" CausesValidation="false">Reload</button>
            <asp:HiddenField ID="hdfDocumentID" runat="server" />
            <asp:HiddenField ID="hdfDocumentShopID" runat="server" />
            <asp:HiddenField ID="hdfIndexList" runat="server" />
        </div>
        <div id="xButton" runat="server">
            <table class="head">
                <tr>
                    <th><asp:Label ID="lb2" runat="server" /></th>
                    <td><asp:Label ID="lbDocumentStatus" runat="server" /> <asp:Label ID="lbDocumentNumber" runat="server" /></td>
                    <th colspan="2"><asp:Label ID="lb1" runat="server" /></th>
                </tr>
                <tr>
                    <th><asp:Label ID="LbDocumentType" runat="server" /></th>
                    <td><asp:DropDownList ID="ddlDocumentType" runat="server" AutoPostBack="true" />
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="ddlDocumentType" InitialValue="0" ErrorMessage="*" Display="Dynamic" />
                        <asp:HiddenField ID="UsePriceSetting" runat="server" /></td>
                    <th><asp:Label ID="lb7" runat="server" /></th>
                    <td><asp:DropDownList ID="ddlVendorGroup" runat="server" AutoPostBack="true" />
                        <asp:Button ID="btnSearchVendor" runat="server" Text="..." CausesValidation="false" /></td>
                </tr>
                <tr>
                    <th><asp:Label ID="lb3" runat="server" /></th>
                    <td><asp:TextBox ID="txtTemplateCode" runat="server" />
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtTemplateCode" ErrorMessage="*" Display="Dynamic" /></td>
                    <th><asp:Label ID="lb8" runat="server" /></th>
                    <td><asp:DropDownList ID="ddlVendor" runat="server" AutoPostBack="true" />
                        <asp:DropDownList ID="ddlvendorvattype" runat="server">
                            <asp:ListItem Value="0" Text="N" /><asp:ListItem Value="1" Text="E" /><asp:ListItem Value="2" Text="V" />
                        </asp:DropDownList></td>
                </tr>
                <tr>
                    <th><asp:Label ID="lb4" runat="server" /></th>
                    <td><asp:TextBox ID="txtTemplateName" runat="server" Width="250" />
                        <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtTemplateName" ErrorMessage="*" Display="Dynamic" /></td>
                    <th><asp:Label ID="Lb9" runat="server" /></th>
                    <td><asp:DropDownList ID="RdoFromDate_DdlDay" runat="server" />
                        <asp:DropDownList ID="RdoFromDate_DdlMonth" runat="server" />
                        <asp:DropDownList ID="RdoFromDate_DdlYear" runat="server" /></td>
                </tr>
                <tr>
                    <th><asp:Label ID="lb5" runat="server" /></th>
                    <td><asp:TextBox ID="txtNote" runat="server" TextMode="MultiLine" Rows="2" Width="250" /></td>
                    <th><asp:Label ID="Lb10" runat="server" /></th>
                    <td><asp:DropDownList ID="RdoToDate_DdlDay" runat="server" />
                        <asp:DropDownList ID="RdoToDate_DdlMonth" runat="server" />
                        <asp:DropDownList ID="RdoToDate_DdlYear" runat="server" /></td>
                </tr>
            </table>
        </div>
        <br />
        <table class="grid">
            <tr>
                <th></th>
                <th><span id="chk" runat="server"></span></th>
                <th><asp:Label ID="lh1" runat="server" /></th>
                <th><asp:Label ID="lh2" runat="server" /></th>
                <th><asp:Label ID="lh3" runat="server" /></th>
                <th id="thPricePerUnit" runat="server"><asp:Label ID="lh4" runat="server" /></th>
                <th id="thUnit" runat="server"><asp:Label ID="lh5" runat="server" /></th>
                <th id="thDiscount" runat="server"><asp:Label ID="lh6" runat="server" /></th>
                <th id="thVAT" runat="server"><asp:Label ID="lh7" runat="server" /></th>
                <th id="thTotal" runat="server"><asp:Label ID="lh8" runat="server" /></th>
                <th><asp:Label ID="lh9" runat="server" /></th>
                <th></th>
            </tr>
            <asp:Label ID="tr1" runat="server" />
            <tr id="trEdit" runat="server">
                <td><button id="btnDelete" runat="server" type="button" CausesValidation="false"></button></td>
                <td><button id="btnCancelMaterial" runat="server" type="button" CausesValidation="false"></button></td>
                <td><asp:TextBox ID="txtCode" runat="server" AutoPostBack="true" Width="90" /><div id="bts" runat="server"></div></td>
                <td><asp:Label ID="lbMaterialName" runat="server" /></td>
                <td><asp:TextBox ID="txtAmount" runat="server" Width="60" /></td>
                <td id="tdPricePerUnit" runat="server"><asp:TextBox ID="txtPricePerUnit" runat="server" Width="70" /></td>
                <td id="tdddlUnit" runat="server"><asp:DropDownList ID="ddlUnit" runat="server" AutoPostBack="true" /></td>
                <td id="tdtxtDiscount" runat="server"><asp:TextBox ID="txtDiscount" runat="server" Width="60" />
                    <asp:DropDownList ID="ddlDiscount" runat="server"><asp:ListItem Value="1" Text="Amt" /><asp:ListItem Value="2" Text="%" /></asp:DropDownList></td>
                <td id="tdddlVAT" runat="server"><asp:DropDownList ID="ddlVAT" runat="server">
                    <asp:ListItem Value="0" Text="N" /><asp:ListItem Value="1" Text="E" /><asp:ListItem Value="2" Text="V" />
                </asp:DropDownList></td>
                <td id="tdTotal" runat="server"><asp:Label ID="lbTotal" runat="server" /></td>
                <td><asp:TextBox ID="txtOrder" runat="server" Width="40" /><asp:DropDownList ID="ddlorder" runat="server" /></td>
                <td><button id="btnSaveMaterial" runat="server" type="button" CausesValidation="false"></button>
                    <asp:HiddenField ID="hdfMaterialID" runat="server" />
                    <asp:HiddenField ID="hdfMaterialUnitID" runat="server" />
                    <asp:HiddenField ID="hdfDocDetailID" runat="server" /></td>
            </tr>
            <asp:Label ID="tr2" runat="server" />
            <tr id="trSubTotal" runat="server">
                <td colspan="9" style="text-align: right;"><asp:Label ID="lf1" runat="server" Text="Sub Total" /></td>
                <td style="text-align: right;"><asp:Label ID="lbSubTotal" runat="server" /></td>
                <td colspan="2"></td>
            </tr>
            <tr id="trDiscount" runat="server">
                <td colspan="9" style="text-align: right;"><asp:Label ID="lf2" runat="server" Text="Discount" /></td>
                <td style="text-align: right;"><asp:Label ID="lbDiscount" runat="server" /></td>
                <td colspan="2"></td>
            </tr>
            <tr id="trNetPrice" runat="server">
                <td colspan="9" style="text-align: right;"><asp:Label ID="lf3" runat="server" Text="Net Price" /></td>
                <td style="text-align: right;"><asp:Label ID="lbNetPrice" runat="server" /></td>
                <td colspan="2"></td>
            </tr>
            <tr id="trTotalVAT" runat="server">
                <td colspan="9" style="text-align: right;"><asp:Label ID="lf4" runat="server" Text="VAT" /></td>
                <td style="text-align: right;"><asp:Label ID="lbTotalVAT" runat="server" /></td>
                <td colspan="2"></td>
            </tr>
            <tr id="trGrandTotal" runat="server">
                <td colspan="9" style="text-align: right;"><asp:Label ID="lf5" runat="server" Text="Grand Total" /></td>
                <td style="text-align: right;"><asp:Label ID="lbGrandTotal" runat="server" /></td>
                <td colspan="2"></td>
            </tr>
            <asp:Label ID="ft" runat="server" />
        </table>
        <div id="responseText" runat="server"><asp:Label ID="msgResponse" runat="server" ForeColor="Red" /></div>
        </div>
        <uc:Footer ID="Footer1" runat="server" />
    </form>
</body>
</html>
