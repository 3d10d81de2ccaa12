<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tournamant.Stats" %>
<html><head><title>Stats</title></head>
<body><form runat="server"><h1>Stats</h1></form></body></html>
