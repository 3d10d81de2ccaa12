<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen._default" %>
<%@ Register TagPrefix="uc" TagName="ClientTopPageNew" Src="ClientTopPageNew.ascx" %>
<%@ Register TagPrefix="uc" TagName="ClientMenu" Src="ClientMenu.ascx" %>
<html><head><title><%# PageTitle %></title></head>
<body><form runat="server">
<uc:ClientTopPageNew id="ClientTopPageNew1" runat="server" />
<h1><%# PageTitle %></h1>
<h2><%# Slogan %></h2>
<uc:ClientMenu id="ClientMenu1" runat="server" />
<h3>News</h3>
<table id="TopNewsTable" runat="server"></table>
</form></body></html>
