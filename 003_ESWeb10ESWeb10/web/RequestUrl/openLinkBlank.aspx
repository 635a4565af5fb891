<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.RequestUrl_openLinkBlank" %>
