<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.SetSlogan" %>
<html><head><title>Site title and slogan</title></head>
<body><form runat="server">
<h1>Site title and slogan</h1>
<table>
<tr><td>Title</td><td><asp:TextBox id="txtTitle" runat="server" Columns="60" /></td></tr>
<tr><td>Slogan</td><td><asp:TextBox id="txtSlogan" runat="server" Columns="60" /></td></tr>
<tr><td>Intro line 1</td><td><asp:TextBox id="txtIntroLine1" runat="server" Columns="60" /></td></tr>
<tr><td>Intro line 2</td><td><asp:TextBox id="txtIntroLine2" runat="server" Columns="60" /></td></tr>
<tr><td>Intro line 3</td><td><asp:TextBox id="txtIntroLine3" runat="server" Columns="60" /></td></tr>
<tr><td>Intro line 4</td><td><asp:TextBox id="txtIntroLine4" runat="server" Columns="60" /></td></tr>
<tr><td>Intro line 5</td><td><asp:TextBox id="txtIntroLine5" runat="server" Columns="60" /></td></tr>
</table>
<asp:Button id="btnUpdate" runat="server" Text="Update" />
</form></body></html>
