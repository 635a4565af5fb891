<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.DefinedUrl" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>外部链接</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <asp:TextBox ID="txtRtClass" runat="server" />
  <asp:TextBox ID="txtUrlName" runat="server" />
  <asp:TextBox ID="txtUrlPath" runat="server" />
  <es:DataGridEx ID="grd" runat="server" ></es:DataGridEx>
  <asp:TextBox ID="txtUrlDes" runat="server" />
  <asp:DropDownList ID="cboIsView" runat="server" />
  <asp:DropDownList ID="cboIsOpen" runat="server" />
  <div id="divRoles" runat="server"></div>
  <asp:Button ID="btnSave" runat="server" Text="保存" />
  <input type="button" id="cmdClear" runat="server" value="清除" />
  <input type="hidden" id="hidRtClass" runat="server" />
  <input type="hidden" id="hidsType" runat="server" />
  <input type="hidden" id="hidLinkid" runat="server" />
  <input type="hidden" id="hidDridCurPage" runat="server" />
  <input type="hidden" id="hidDridSortExp" runat="server" />
  <input type="hidden" id="hidRoleIds" runat="server" />
  <input type="hidden" id="hidRoleNames" runat="server" />
  <input type="hidden" id="hidDeptIds" runat="server" />
  <input type="hidden" id="hidDeptNames" runat="server" />
  <input type="hidden" id="hidRoles" runat="server" />
  <input type="hidden" id="hidDepts" runat="server" />
  <input type="hidden" id="hidTmpClassId" runat="server" />
</form></body></html>
