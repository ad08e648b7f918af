<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorvaLin._Default" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="Menu.ascx" %>
<!DOCTYPE html>
<html>
<head><title>TorneZo Direct</title></head>
<body>
  <form id="Form1" runat="server">
    <uc:Header id="Header1" runat="server" />
    <uc:Menu id="Menu1" runat="server" />
    <div id="Introduction">
      <h2>Introduction</h2>
      <p>Device status and configuration of 7810PC receivers, supervisors and communicators.</p>
    </div>
    <script type="text/javascript"><asp:Literal id="ltlAlert" runat="server" EnableViewState="false" /></script>
  </form>
</body>
</html>
