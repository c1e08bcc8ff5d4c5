<%@ Control Language="C#" AutoEventWireup="false" Inherits="UserControl_Menu" %>
<div style="padding:4px 0;border-bottom:1px solid #999"><a href="../default.aspx">Menu</a></div>
