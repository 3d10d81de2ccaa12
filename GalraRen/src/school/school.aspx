<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.school" %>
<html><head><title>School</title></head>
<body><form runat="server"><h1>School</h1></form></body></html>
