<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorvaLin.Login" %>
<!DOCTYPE html>
<html>
<head><title>TorneZo Direct - Sign in</title></head>
<body>
  <form id="Form1" runat="server">
    <h2>TorneZo Direct</h2>
    <p>User name: <asp:TextBox id="txtUserName" runat="server" /></p>
    <p>Password: <asp:TextBox id="txtPassword" runat="server" TextMode="Password" /></p>
    <p><asp:Button id="btnLogin" runat="server" Text="Sign in" /></p>
    <p><asp:Label id="lblMessage" runat="server" EnableViewState="false" /></p>
  </form>
</body>
</html>
