<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.TeacherDefault" %>
<html><head><title>Teachers</title></head>
<body><form runat="server"><asp:LinkButton id="lnkTeacherLogout" runat="server" Text="Logout" /></form></body></html>
