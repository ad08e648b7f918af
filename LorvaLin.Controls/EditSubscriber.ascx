<%@ Control Language="C#" AutoEventWireup="false" Inherits="LorvaLin.EditSubscriber" %>
<script type="text/javascript">
// Key filters of the account box: digits, or in ten-digit mode the characters that
// Common_Code.ValidateDialerHex accepts (0-9 and B-F).
function AccountKey() { var e = window.event; return String.fromCharCode(e.which || e.keyCode); }
function CheckAccountInput() { return /^[0-9]$/.test(AccountKey()); }
function CheckAccountInputTenDigit() { return /^[0-9B-Fb-f]$/.test(AccountKey()); }
</script>
<h3>Communicator configuration <asp:Label id="lbl_Account" runat="server" /></h3>
<table>
  <tr><td>Supervision</td><td>
    <asp:DropDownList id="DropDownEditSupervision" runat="server">
      <asp:ListItem Value=""></asp:ListItem>
      <asp:ListItem Value="000,01,30">UL 90 sec</asp:ListItem>
      <asp:ListItem Value="000,06,00">US UL 6 min</asp:ListItem>
      <asp:ListItem Value="001,00,00">1 hour</asp:ListItem>
      <asp:ListItem Value="024,00,00">24 hours</asp:ListItem>
      <asp:ListItem Value="720,00,00">30 days</asp:ListItem>
      <asp:ListItem Value="000,00,00">No supervision</asp:ListItem>
    </asp:DropDownList></td></tr>
  <tr><td>Primary address</td><td><asp:TextBox id="txtEditCSIP1" runat="server" Columns="15" />
    Port <asp:TextBox id="txtEditCSPort1" runat="server" Columns="5" /></td></tr>
  <tr><td>Secondary address</td><td><asp:TextBox id="txtEditCSIP2" runat="server" Columns="15" />
    Port <asp:TextBox id="txtEditCSPort2" runat="server" Columns="5" /></td></tr>
  <tr><td>Account</td><td><asp:Label id="lblEditAccountPadding" runat="server" Text="000000" />
    <asp:TextBox id="txtEditAccountNumber" runat="server" /></td></tr>
  <tr><td colspan="2"><asp:Button id="btnUpdate" runat="server" Text="Update" />
    <asp:Button id="btnExit" runat="server" Text="Exit" /></td></tr>
</table>
<input type="hidden" id="TabId" runat="server" />
<script type="text/javascript"><asp:Literal id="ltlAlert" runat="server" EnableViewState="false" /></script>
