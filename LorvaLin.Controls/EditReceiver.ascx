<%@ Control Language="C#" AutoEventWireup="false" Inherits="LorvaLin.EditReceiver" %>
<h3>Receiver configuration <asp:Label id="lbl_Account" runat="server" /></h3>
<table id="ReceiverDetailsTable" runat="server">
  <tr>
    <td>Receiver <asp:TextBox id="txtEditRecv" runat="server" Columns="3" />
      Group <asp:TextBox id="txtEditGroup" runat="server" Columns="3" /></td>
  </tr>
  <tr>
    <td>
      <asp:DropDownList id="DropdownAuto" runat="server" AutoPostBack="true">
        <asp:ListItem Value="0">Manual</asp:ListItem>
        <asp:ListItem Value="1">Auto Connect</asp:ListItem>
        <asp:ListItem Value="2">Direct Connect</asp:ListItem>
      </asp:DropDownList>
      <asp:CheckBox id="chkSpecifyAutoIP" runat="server" Text="Specify address" AutoPostBack="true" />
      <asp:Label id="lblAutoIPIP" runat="server" Text="Address" />
      <asp:TextBox id="txtAutoIPIP" runat="server" Columns="15" AutoPostBack="true" />
      <asp:Label id="lblAutoIPPort" runat="server" Text="Port" />
      <asp:TextBox id="txtAutoIPPort" runat="server" Columns="5" /><br />
      <asp:Label id="lblBaudRate" runat="server" Text="Baud rate" />
      <asp:DropDownList id="DropDownBaudRate" runat="server">
        <asp:ListItem>300</asp:ListItem>
        <asp:ListItem>600</asp:ListItem>
        <asp:ListItem>1200</asp:ListItem>
        <asp:ListItem>2400</asp:ListItem>
        <asp:ListItem>4800</asp:ListItem>
        <asp:ListItem>9600</asp:ListItem>
      </asp:DropDownList>
      <asp:CheckBox id="chkFailToManual" runat="server" Text="Fail to manual" AutoPostBack="true" />
      <asp:CheckBox id="chkVPN" runat="server" Text="VPN" /><br />
      Report format
      <asp:DropDownList id="DropDownReportFormat" runat="server">
        <asp:ListItem Value="0">Format 0</asp:ListItem>
        <asp:ListItem Value="1">Format 1</asp:ListItem>
        <asp:ListItem Value="2">Format 2</asp:ListItem>
      </asp:DropDownList>
      Line number <asp:TextBox id="txtEditLineNumber" runat="server" Columns="3" />
      <asp:RangeValidator id="RXRange" runat="server" ControlToValidate="txtEditLineNumber" Type="Integer"
        MinimumValue="1" MaximumValue="99" ErrorMessage="Line number 1 to 99" Display="Dynamic" />
    </td>
  </tr>
  <tr>
    <td id="RolesDetail" runat="server">
      <asp:Label id="lblThisRecv" runat="server" Text="This receiver's role" />
      <asp:DropDownList id="DropDownPCSMode" runat="server" AutoPostBack="true">
        <asp:ListItem Value="0">None</asp:ListItem>
        <asp:ListItem Value="1">Primary</asp:ListItem>
        <asp:ListItem Value="2">Secondary</asp:ListItem>
      </asp:DropDownList>
      <asp:Label id="lblThisCSIP" runat="server" Text="Address" />
      <asp:TextBox id="txtThisCSIP" runat="server" Columns="15" />
      <asp:CheckBox id="chkSupportSupervision" runat="server" Text="Support supervision" AutoPostBack="true" /><br />
      <asp:Label id="lblOtherRecv" runat="server" Text="Other receiver's role" />
      <asp:DropDownList id="DropDownOtherPCSMode" runat="server" AutoPostBack="true">
        <asp:ListItem Value="0">None</asp:ListItem>
        <asp:ListItem Value="1">Primary</asp:ListItem>
        <asp:ListItem Value="2">Secondary</asp:ListItem>
      </asp:DropDownList>
      <asp:Label id="lblOtherCSIP" runat="server" Text="Address" />
      <asp:TextBox id="txtOtherCSIP" runat="server" Columns="15" />
    </td>
  </tr>
  <tr>
    <td>
      <asp:Label id="lblListenPort" runat="server" Text="Listen port" />
      <asp:TextBox id="txtEditListenPort" runat="server" Columns="5" />
      <asp:CheckBox id="chkSpecifyListenIP" runat="server" Text="Specify address" AutoPostBack="true" />
      <asp:Label id="lblListenIP" runat="server" Text="Address" />
      <asp:TextBox id="txtListenIP" runat="server" Columns="15" AutoPostBack="true" /><br />
      <asp:Label id="lblCompassPort" runat="server" Text="Compass port" />
      <asp:TextBox id="txtEditCompassPort" runat="server" Columns="5" />
      <asp:CheckBox id="chkSpecifyCompassIP" runat="server" Text="Specify address" AutoPostBack="true" />
      <asp:Label id="lblCompassIP" runat="server" Text="Address" />
      <asp:TextBox id="txtCompassIP" runat="server" Columns="15" /><br />
      <asp:Label id="lblWebPort" runat="server" Text="Web port" />
      <asp:TextBox id="txtEditWebPort" runat="server" Columns="5" />
    </td>
  </tr>
  <tr>
    <td>
      Receive mode
      <asp:DropDownList id="DropDownTornezo" runat="server" AutoPostBack="true">
        <asp:ListItem Value="0">Interate</asp:ListItem>
        <asp:ListItem Value="1">Hierarchical</asp:ListItem>
        <asp:ListItem Value="2">Independent</asp:ListItem>
      </asp:DropDownList>
      <asp:Label id="lblOldAlarmTime" runat="server" Text="Old alarm time" />
      <asp:DropDownList id="DropDownOldAlarmTime" runat="server">
        <asp:ListItem>000 05 00</asp:ListItem>
        <asp:ListItem>000 10 00</asp:ListItem>
        <asp:ListItem>000 15 00</asp:ListItem>
        <asp:ListItem>000 30 00</asp:ListItem>
        <asp:ListItem>001 00 00</asp:ListItem>
      </asp:DropDownList>
      <asp:Label id="lblSupervision" runat="server" Text="Supervision" />
      <asp:DropDownList id="DropDownSupervision" runat="server" AutoPostBack="true">
        <asp:ListItem>000 00 00</asp:ListItem>
        <asp:ListItem>001 00 00</asp:ListItem>
        <asp:ListItem>004 00 00</asp:ListItem>
        <asp:ListItem>012 00 00</asp:ListItem>
        <asp:ListItem>024 00 00</asp:ListItem>
        <asp:ListItem>048 00 00</asp:ListItem>
      </asp:DropDownList>
    </td>
  </tr>
  <tr>
    <td><asp:Button id="btnUpdate" runat="server" Text="Update" />
      <asp:Button id="btnExit" runat="server" Text="Exit" CausesValidation="false" /></td>
  </tr>
</table>
<input type="hidden" id="TabId" runat="server" />
<script type="text/javascript"><asp:Literal id="ltlAlert" runat="server" EnableViewState="false" /></script>
