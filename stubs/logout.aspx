<%@ Page Language="C#" AutoEventWireup="false" Inherits="Stubs_Logout" %>
<%-- Stand-in for the program's sign-out page: signs out, then a sign-in form checked against Web.config's credentials --%>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        User <asp:TextBox ID="txtUser" runat="server" />
        Password <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" />
        <asp:Label ID="lbMessage" runat="server" ForeColor="Red" />
    </form>
</body>
</html>
