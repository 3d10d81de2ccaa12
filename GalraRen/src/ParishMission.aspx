<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.ParishMission" %>
<html><head><title>Parish Mission</title></head>
<body><form runat="server"><h1>Parish Mission</h1></form></body></html>
