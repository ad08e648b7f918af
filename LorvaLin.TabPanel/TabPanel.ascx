<%@ Control Language="C#" AutoEventWireup="false" Inherits="LorvaLin.TabPanel" %>
<script type="text/javascript">
// Shows the chosen container, hides the others of the panel's ContainerIdList (and its additional
// ids unless "Show All" is chosen), marks the chosen tab and keeps the choice for a postback.
function tabSelect(panelId, containerId) {
  var ids = document.getElementById(panelId + "_ContainerIdList").value.split("|");
  var extra = document.getElementById(panelId + "_AddtlIdList").value.split("|");
  var showAll = containerId == "ShowAll";
  for (var i = 0; i < ids.length; i++) {
    if (ids[i] == "") continue;
    var container = document.getElementById(ids[i]);
    if (container) container.style.display = (showAll || ids[i] == containerId) ? "block" : "none";
    var tab = document.getElementById("tab" + ids[i]);
    if (tab) tab.className = ids[i] == containerId ? "SelectedTab" : "UnSelectedTab";
  }
  for (var j = 0; j < extra.length; j++) {
    var item = extra[j] == "" ? null : document.getElementById(extra[j]);
    if (item) item.style.display = showAll ? "block" : "none";
  }
  document.getElementById(panelId + "_SelectedDataContainerId").value = containerId;
}
function ShowAll(panelId, showAllId) {
  tabSelect(panelId, showAllId);
}
</script>
<div id="displayTabs" runat="server" class="Tabs"></div>
<asp:Literal id="litInitTab" runat="server" />
<input type="hidden" id="ContainerIdList" runat="server" />
<input type="hidden" id="AddtlIdList" runat="server" />
<input type="hidden" id="SelectedDataContainerId" runat="server" />
