<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.News" %>
<html><head><title>News</title></head>
<body><form runat="server">
<h1>News</h1>
<p><asp:Image id="imgTop" runat="server" ImageUrl='<%# TopImagePath %>' /><br>
<input type="file" id="TopPicture" runat="server" />
<asp:Button id="btnTopPicUpdate" runat="server" Text="Upload top picture" />
<asp:LinkButton id="RemoveTPic" runat="server" Text="Remove top picture" /></p>
<p><a id="addNewslink" runat="server">Add news</a></p>
<table id="NewsTable" runat="server" border="1">
<tr><th>Date</th><th>News</th><th></th></tr>
</table>
</form></body></html>
