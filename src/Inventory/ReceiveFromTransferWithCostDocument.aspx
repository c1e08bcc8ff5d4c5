<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_ReceiveFromTransferWithCostDocument" %>
<%@ Register Src="~/UserControl/Menu.ascx" TagPrefix="uc" TagName="Menu" %>
<%@ Register Src="~/UserControl/Footer.ascx" TagPrefix="uc" TagName="Footer" %>
<!DOCTYPE html>
<html>
<head runat="server">
<meta charset="utf-8" />
<title>Receive From Transfer With Cost</title>
</head>
<body>
<form id="form1" runat="server">
<uc:Menu ID="menu" runat="server" />
<h3><asp:Label ID="lt" runat="server" /></h3>
<div>
<button id="btnCreateDocument" runat="server" type="button">Create Document</button>
<button id="btnSeachDocument" runat="server" type="button">Search Document</button>
<button id="btnSave" runat="server" type="button">Save</button>
<button id="btnTemplate" runat="server" type="button" style="display:none">Template</button>
<button id="btnAppove" runat="server" type="button">Approve</button>
<button id="btnCancelDocment" runat="server" type="button">Cancel Document</button>
<button id="btnPreview" runat="server" type="button" style="display:none">Preview</button>
<button id="btnPrint" runat="server" type="button">Print</button>
</div>
<div id="responseText" runat="server"><asp:Label ID="msgResponse" runat="server" ForeColor="Red" /></div>
<asp:HiddenField ID="hfd_action_button" runat="server" />
<asp:HiddenField ID="hdfDocumentID" runat="server" />
<asp:HiddenField ID="hdfDocumentShopID" runat="server" />
<asp:HiddenField ID="hdfIndexList" runat="server" />
<asp:HiddenField ID="hdfAuthoizeWindows" runat="server" />
<table cellpadding="3">
<tr><td colspan="4"><b><asp:Label ID="lbDocumentName" runat="server" /></b></td></tr>
<tr><td><asp:Label ID="lb1" runat="server" Text="Status" /></td><td><asp:Label ID="lbDocumentStatus" runat="server" /></td>
<td><asp:Label ID="lb2" runat="server" Text="Document No." /></td><td><asp:Label ID="lbDocumentNumber" runat="server" /></td></tr>
<tr><td><asp:Label ID="Label1" runat="server" Text="From Inventory" /></td><td><asp:TextBox ID="txtFromInv" runat="server" ReadOnly="true" /></td>
<td><asp:Label ID="lb3" runat="server" Text="To Inventory" /></td><td><asp:TextBox ID="txtInv" runat="server" ReadOnly="true" /></td></tr>
<tr><td><asp:Label ID="lb4" runat="server" Text="Date" /></td>
<td><asp:DropDownList ID="RdoDocs_DdlDay" runat="server" /> <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" /> <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" /></td>
<td><asp:Label ID="lb5" runat="server" Text="Reference" /></td><td><asp:Label ID="lbDocumentRef" runat="server" /></td></tr>
<tr><td><asp:Label ID="lb7" runat="server" Text="Invoice No." /></td><td><asp:TextBox ID="txtInvoice" runat="server" /></td>
<td><asp:Label ID="lb6" runat="server" Text="Note" /></td><td><asp:TextBox ID="txtNote" runat="server" Width="250px" /></td></tr>
</table>
<div><button id="cmdEditMultipleDocDetail" runat="server" type="button">Edit Multiple Detail</button></div>
<table border="1" cellspacing="0" cellpadding="3" style="border-collapse:collapse">
<thead>
<tr>
<th><asp:Label ID="lh1" runat="server" Text="No" /></th>
<th><span id="chk" runat="server"></span></th>
<th><asp:Label ID="lh2" runat="server" Text="Code" /></th>
<th>Name</th>
<th id="thRequestAmount" runat="server"><asp:Label ID="lblRequestAmount" runat="server" /></th>
<th id="thTransferOriginalAmount" runat="server"><asp:Label ID="lblTransferOriginalAmount" runat="server" /></th>
<th id="thTransferAmount" runat="server"><asp:Label ID="lblTransferAmount" runat="server" /></th>
<th><asp:Label ID="lblAmount" runat="server" Text="Qty" /></th>
<th><asp:Label ID="lh5" runat="server" Text="Unit" /></th>
<th><asp:Label ID="lh4" runat="server" Text="Price" /></th>
<th><asp:Label ID="lh6" runat="server" Text="Discount" /></th>
<th><asp:Label ID="lh7" runat="server" Text="VAT" /></th>
<th id="thTransferTotalPrice" runat="server"><asp:Label ID="lblTransferTotalPrice" runat="server" /></th>
<th><asp:Label ID="lh8" runat="server" Text="Total" /></th>
<th></th>
</tr>
</thead>
<asp:Label ID="tr1" runat="server" />
<tr id="trEdit" runat="server">
<td runat="server" colspan="2"><button id="btnDelete" runat="server" type="button">Delete</button><button id="btnCancelMaterial" runat="server" type="button">Cancel</button></td>
<td runat="server"><asp:TextBox ID="txtCode" runat="server" AutoPostBack="true" Width="80px" /><button id="btnSearchMaterial" runat="server" type="button">...</button></td>
<td runat="server"><asp:Label ID="lbMaterialName" runat="server" /></td>
<td id="tdRequestAmount" runat="server" style="text-align:center;"><asp:Label ID="lbRequestAmount" runat="server" /></td>
<td id="tdTransferOriginalAmount" runat="server" style="text-align:center;"><asp:Label ID="lblOriginalTransferAmount" runat="server" /></td>
<td id="tdTransferAmount" runat="server" style="text-align:center;"><asp:Label ID="lbTransferAmount" runat="server" /><asp:HiddenField ID="hdfCompareTransferAmount" runat="server" /></td>
<td runat="server"><asp:TextBox ID="txtAmount" runat="server" Width="60px" /></td>
<td runat="server"><asp:DropDownList ID="ddlUnit" runat="server" AutoPostBack="true" /></td>
<td runat="server"><asp:TextBox ID="txtPricePerUnit" runat="server" Width="70px" /></td>
<td runat="server"><asp:TextBox ID="txtDiscount" runat="server" Width="50px" /><asp:DropDownList ID="ddlDiscount" runat="server"><asp:ListItem Value="1" Text="Amount" /><asp:ListItem Value="2" Text="%" /></asp:DropDownList></td>
<td runat="server"><asp:DropDownList ID="ddlVAT" runat="server"><asp:ListItem Value="0" Text="N" /><asp:ListItem Value="1" Text="E" /><asp:ListItem Value="2" Text="V" /></asp:DropDownList></td>
<td id="tdTotalTransfer" runat="server" style="text-align:right;"><asp:Label ID="lblTotalTransfer" runat="server" /></td>
<td runat="server" style="text-align:right;"><asp:Label ID="lbTotal" runat="server" /></td>
<td runat="server"><button id="btnSaveMaterial" runat="server" type="button">Add</button><asp:HiddenField ID="hdfMaterialID" runat="server" /><asp:HiddenField ID="hdfMaterialUnitID" runat="server" /><asp:HiddenField ID="hdfDocDetailID" runat="server" /></td>
</tr>
<asp:Label ID="tr2" runat="server" />
<tr><td id="tdDocumentSubTotal" runat="server" colspan="9" style="text-align:right;"><asp:Label ID="lf1" runat="server" /></td><td style="text-align:right;"><asp:Label ID="lbSubTotal" runat="server" /></td><td></td></tr>
<tr><td id="tdDocumentDiscount" runat="server" colspan="9" style="text-align:right;"><asp:Label ID="lf2" runat="server" /></td><td style="text-align:right;"><asp:Label ID="lbDiscount" runat="server" /></td><td></td></tr>
<tr><td id="tdDocumentNetPrice" runat="server" colspan="9" style="text-align:right;"><asp:Label ID="lf3" runat="server" /></td><td style="text-align:right;"><asp:Label ID="lbNetPrice" runat="server" /></td><td></td></tr>
<tr><td id="tdDocumentTotalVAT" runat="server" colspan="9" style="text-align:right;"><asp:Label ID="lf4" runat="server" /></td><td style="text-align:right;"><asp:Label ID="lbTotalVAT" runat="server" /></td><td></td></tr>
<tr><td id="tdDocumentGrandTotal" runat="server" colspan="9" style="text-align:right;"><asp:Label ID="lf5" runat="server" /></td><td style="text-align:right;"><b><asp:Label ID="lbGrandTotal" runat="server" /></b></td><td></td></tr>
<asp:Label ID="ft" runat="server" />
</table>
<uc:Footer ID="Footer1" runat="server" />
</form>
<script type="text/javascript">
document.addEventListener('click', function (e) {
    var s = e.target;
    if (s && s.id === 'chks_11') {
        var boxes = document.querySelectorAll('input.chks_12');
        for (var i = 0; i < boxes.length; i++) { boxes[i].checked = s.checked; }
    }
});
</script>
</body>
</html>
