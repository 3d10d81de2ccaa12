<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.ViewVolunteerForm" %>
<%@ Register TagPrefix="uc" TagName="VolunteerView" Src="VolunteerView.ascx" %>
<html><head><title>Parent volunteer</title></head>
<body><form runat="server">
<h1>Parent volunteer</h1>
<uc:VolunteerView id="VolunteerView1" runat="server" />
</form></body></html>
