<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.Stats1" %>
<html><head><title>Stats</title></head>
<body><form runat="server"><h1>Stats</h1></form></body></html>
