<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.UI_login" %>
<!-- Stand-in for the bank's sign-in: a seeded user id signs in, then the screens of the user's job role are listed. -->
<html>
<head><title>NPA - Sign in</title></head>
<body>
  <form id="Form1" runat="server">
    <h3>NPA back office</h3>
    <asp:Panel id="pnlLogin" runat="server">
      User id <asp:TextBox id="txtUsrId" runat="server" />
      <asp:Button id="btnLogin" runat="server" Text="Sign in" />
    </asp:Panel>
    <asp:Label id="lblMsg" runat="server" />
    <asp:Literal id="litMenu" runat="server" />
  </form>
</body>
</html>
