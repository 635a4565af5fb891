<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ESWeb10.ESWeb10.sysShowGrd" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>部门和用户</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <input type="button" id="btnProp" runat="server" value="属性" />
  <asp:Button ID="btnDelete" runat="server" Text="删除" />
  <input type="button" id="btnDeptAdmin" runat="server" value="管理员" />
  <asp:Button ID="btnUnLock" runat="server" Text="解锁" />
  <asp:Button ID="btnClearPwd" runat="server" Text="清空密码" />
  <input type="button" id="btnHandOverJob" runat="server" value="交接工作" />
  <input type="button" id="btnHandOverDesign" runat="server" value="交接设计" />
  <es:DataGridEx ID="grd" runat="server" AllowSorting="true" AllowPaging="true" OnSortCommand="dataGridSort"><Columns><asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn></Columns></es:DataGridEx>
  <asp:Label ID="lblRecordNum" runat="server" />
  <asp:LinkButton ID="btnFirst" runat="server" Text="首页" CommandArgument="first" OnCommand="PageChange" />
  <asp:Label ID="lblFirst" runat="server" />
  <asp:LinkButton ID="btnPre" runat="server" Text="上一页" CommandArgument="pre" OnCommand="PageChange" />
  <asp:Label ID="lblPre" runat="server" />
  <asp:LinkButton ID="btnNext" runat="server" Text="下一页" CommandArgument="next" OnCommand="PageChange" />
  <asp:Label ID="lblNext" runat="server" />
  <asp:LinkButton ID="btnLast" runat="server" Text="末页" CommandArgument="last" OnCommand="PageChange" />
  <asp:Label ID="lblLast" runat="server" />
  <asp:Label ID="lblCurPage" runat="server" />
  <asp:Label ID="lblPageNum" runat="server" />
  <asp:TextBox ID="txtCurPage" runat="server" />
  <asp:Button ID="btnGo" runat="server" Text="转到" />
  <asp:LinkButton ID="refreshSelf" runat="server" Text="刷新" />
  <input type="hidden" id="hidType" runat="server" />
  <input type="hidden" id="hidDeptName" runat="server" />
  <input type="hidden" id="hidDeptId" runat="server" />
  <input type="hidden" id="hidCurruntRow" runat="server" />
  <input type="hidden" id="hidIsOuter" runat="server" />
  <input type="hidden" id="hidSelIds" runat="server" />
  <input type="hidden" id="hidIsDel" runat="server" />
</form></body></html>
