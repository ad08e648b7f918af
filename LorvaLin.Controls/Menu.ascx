<%@ Control Language="C#" AutoEventWireup="false" Inherits="LorvaLin.Menu" %>
<div class="Menu">
  <asp:Repeater id="MenuSections" runat="server">
    <ItemTemplate>
      <a class="<%# ((LorvaLin.Common_Code.MenuItem)Container.DataItem).TagColor %>" href="<%# ((LorvaLin.Common_Code.MenuItem)Container.DataItem).URL %>" target="<%# ((LorvaLin.Common_Code.MenuItem)Container.DataItem).TargetName %>" title="<%# ((LorvaLin.Common_Code.MenuItem)Container.DataItem).Title %>"><%# ((LorvaLin.Common_Code.MenuItem)Container.DataItem).Name %></a>
    </ItemTemplate>
  </asp:Repeater>
</div>
