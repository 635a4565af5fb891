<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_preSave" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>preSave</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  function doCancel() { parent.document.getElementById('preSave').style.display = 'none'; }
  // Picks the users of a next task among those of its roles (or else its departments): appfunc_SelGrid.
  function popUp(idField, nameField, exceptCom, roles, depts, rtId) {
    window.open('SelGrid.aspx?p=' + (roles ? 'Role' : 'Dept') + '&u=' + encodeURIComponent(roles || depts) + '&s=' + encodeURIComponent(exceptCom) +
      '&r=' + encodeURIComponent(rtId) + '&f=' + idField + '&g=' + nameField, 'selGrid', 'width=300,height=320');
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
