<%@ Page Language="C#" AutoEventWireup="false" Inherits="WELNONO.TTErrPage" %>
<html>
<head><title>NPA - Error</title></head>
<body>
  <form id="Form1" runat="server">
    <h3>The request could not be completed</h3>
    <asp:Label id="lblErrMsg" runat="server" />
    <p><a href="/UI_login.aspx">Back to the menu</a></p>
  </form>
</body>
</html>
