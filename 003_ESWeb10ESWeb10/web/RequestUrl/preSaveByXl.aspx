<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.RequestUrl_preSaveByXl" %>
