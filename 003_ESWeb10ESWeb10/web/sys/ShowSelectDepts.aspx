<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.ShowSelectDepts" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>选择部门</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <es:DataGridEx ID="grdDepts" runat="server" ></es:DataGridEx>
  <input type="hidden" id="hidIds" runat="server" />
  <input type="hidden" id="hidDepts" runat="server" />
  <input type="hidden" id="hidRow" runat="server" />
</form></body></html>
