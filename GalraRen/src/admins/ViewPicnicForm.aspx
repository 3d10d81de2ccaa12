<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.ViewPicnicForm" %>
<%@ Register TagPrefix="uc" TagName="PicnicView" Src="PicnicView.ascx" %>
<html><head><title>Picnic reservation</title></head>
<body><form runat="server">
<h1>Picnic reservation</h1>
<uc:PicnicView id="PicnicView1" runat="server" />
</form></body></html>
