<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.DefaultPage" %>
<html><head><title>Administration</title></head>
<body><form runat="server"><h1>Administration</h1></form></body></html>
