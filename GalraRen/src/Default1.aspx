<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen._default4" %>
<%@ Register TagPrefix="uc" TagName="ClientTopPageNew" Src="ClientTopPageNew.ascx" %>
<%@ Register TagPrefix="uc" TagName="ClientMenu" Src="ClientMenu.ascx" %>
<html><head><title><%# PageTitle %></title></head>
<body><form runat="server">
<uc:ClientTopPageNew id="ClientTopPageNew1" runat="server" />
<h1><%# PageTitle %></h1>
<h2><%# Slogan %></h2>
<uc:ClientMenu id="ClientMenu1" runat="server" />
<table><tr>
<td id="NewsImageTD" runat="server"><asp:Image id="NewsTop" runat="server" ImageUrl='<%# NewsImagePath %>' AlternateText="News" /></td>
<td id="SchoolTR" runat="server"><asp:Image id="Image1" runat="server" ImageUrl='<%# SchoolImagePath %>' AlternateText="School" /></td>
</tr></table>
<h3>News</h3>
<table id="TopNewsTable" runat="server"></table>
<h3>Quick links</h3>
<table id="QuickLinksTable" runat="server"></table>
<p><span id="FatherNameSpan" runat="server"></span></p>
<p><span id="WelcomeLbl" runat="server"></span></p>
</form></body></html>
