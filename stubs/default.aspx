<%@ Page Language="C#" AutoEventWireup="false" Inherits="Stubs_Default" %>
<%-- Stand-in for the program's menu: a link that opens the receive page with the query's ids, or the seed staff's --%>
<!DOCTYPE html>
<html>
<head><title>Menu</title></head>
<body>
    <asp:HyperLink ID="lnkReceive" runat="server" Text="Receive From Transfer With Cost" />
</body>
</html>
