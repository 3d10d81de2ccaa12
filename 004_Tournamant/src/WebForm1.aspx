<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tournament.WebForm1" %>
<html><head><title>Tournament</title></head>
<body><form runat="server"><h1>Tournament</h1></form></body></html>
