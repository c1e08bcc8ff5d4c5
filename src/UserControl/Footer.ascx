<%@ Control Language="C#" AutoEventWireup="false" Inherits="UserControl_Footer" %>
<div style="padding:4px 0;border-top:1px solid #999;font-size:smaller">Inventory</div>
