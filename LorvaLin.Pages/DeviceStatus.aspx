<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorvaLin.DeviceStatus" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="Menu.ascx" %>
<%@ Register TagPrefix="uc" TagName="TabPanel" Src="TabPanel.ascx" %>
<%@ Register TagPrefix="uc" TagName="EditReceiver" Src="EditReceiver.ascx" %>
<%@ Register TagPrefix="uc" TagName="EditSubscriber" Src="EditSubscriber.ascx" %>
<!DOCTYPE html>
<html>
<head><title>TorneZo Direct - Device Status</title></head>
<body>
  <form id="Form1" runat="server">
    <uc:Header id="Header1" runat="server" />
    <uc:Menu id="Menu1" runat="server" />
    <p>
      City <asp:TextBox id="txtCity" runat="server" MaxLength="4" Columns="4" />
      CS <asp:TextBox id="txtCS" runat="server" MaxLength="4" Columns="4" />
      Subscriber <asp:TextBox id="txtSubscriber" runat="server" MaxLength="4" Columns="4" />
      <asp:Button id="btnAccount" runat="server" Text="Status by Account" />
    </p>
    <p>
      Device ID <asp:TextBox id="txtDeviceID" runat="server" MaxLength="12" Columns="12" />
      <asp:Button id="btnDevice" runat="server" Text="Status by Device ID" />
    </p>
    <p><asp:Label id="lblNotFound" runat="server" EnableViewState="false" /></p>
    <asp:Panel id="pnlResult" runat="server">
      <uc:TabPanel id="Tabs" runat="server" />
      <div id="divStatus" runat="server">
        <table>
          <tr><td>Account</td><td><asp:Label id="lblAccount" runat="server" /></td></tr>
          <tr><td>Device Type</td><td><asp:Label id="lblDeviceType" runat="server" /></td></tr>
          <tr><td>Device ID</td><td><asp:Label id="lblDeviceID" runat="server" /></td></tr>
          <tr><td>Status</td><td><asp:Label id="lblDeviceStatus" runat="server" /></td></tr>
          <tr><td>Last Heard</td><td><asp:Label id="lblLastHeard" runat="server" /></td></tr>
          <tr><td>Supervision</td><td><asp:Label id="lblSupervision" runat="server" /></td></tr>
          <tr><td>Current Status</td><td><asp:Label id="lblCurrentStatus" runat="server" /></td></tr>
          <tr><td>Status Detail</td><td><asp:Label id="lblStatusDetail" runat="server" /></td></tr>
          <tr><td>Software Version</td><td><asp:Label id="lblSoftwareVersion" runat="server" /></td></tr>
          <tr><td>Last IP</td><td><asp:Label id="lblLastIP" runat="server" /></td></tr>
          <tr><td>Host Name</td><td><asp:Label id="lblHostName" runat="server" /></td></tr>
        </table>
      </div>
      <div id="divEdit" runat="server">
        <uc:EditReceiver id="EditReceiver1" runat="server" />
        <uc:EditSubscriber id="EditSubscriber1" runat="server" />
      </div>
    </asp:Panel>
    <script type="text/javascript"><asp:Literal id="ltlAlert" runat="server" EnableViewState="false" /></script>
  </form>
</body>
</html>
