<%@ Control Language="C#" AutoEventWireup="false" Inherits="LorvaLin.Header" %>
<div class="Header">
  <asp:HyperLink id="HeaderLink" runat="server" NavigateUrl="Default.aspx">TorneZo Direct</asp:HyperLink>
  <span id="UsernameSpan" runat="server">Welcome <asp:Label id="username" runat="server" /></span>
  <asp:Label id="lNotes" runat="server" />
</div>
