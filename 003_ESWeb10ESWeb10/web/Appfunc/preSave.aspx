<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_preSave" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>preSave</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  function doCancel() { parent.document.getElementById('preSave').style.display = 'none'; }
  // Picks the users of a next task (appfunc_SelGrid lists those of its roles or departments); ids, comma-separated.
  function popUp(idField, nameField, exceptCom, roles, depts, rtId) {
    var v = prompt('处理人', document.getElementById(idField).value);
    if (v != null) { document.getElementById(idField).value = v; document.getElementById(nameField).value = v; }
  }
</script></head>
<body>
<form id="Form1" runat="server">
  <asp:Panel ID="PanelGen" runat="server">表单：<asp:TextBox ID="txtRtId" runat="server" ReadOnly="true" /> 填报人：<asp:TextBox ID="txtUserName" runat="server" ReadOnly="true" /></asp:Panel>
  <asp:Panel ID="PanelTime" runat="server">日期：<asp:TextBox ID="txtTimeDesc" runat="server" ReadOnly="true" /></asp:Panel>
  <asp:Panel ID="PanelWf" runat="server">
    <asp:DataGrid ID="GridUser" runat="server" AutoGenerateColumns="false">
      <Columns>
        <asp:BoundColumn DataField="fld0" />
        <asp:TemplateColumn><ItemTemplate>
          <input type="hidden" id="txtUser" runat="server" /><asp:TextBox ID="txtUserName" runat="server" />
          <input type="button" id="btnSelect" runat="server" value="..." /><input type="hidden" id="txtTId" runat="server" />
        </ItemTemplate></asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
  </asp:Panel>
  <input type="hidden" id="hidMbHasNextTask" runat="server" />
  <input type="button" id="btnSave" runat="server" value="确定" /> <input type="button" value="取消" onclick="doCancel()" />
</form>
</body></html>
