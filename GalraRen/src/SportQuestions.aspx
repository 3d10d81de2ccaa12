<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.SportQuestions" %>
<html><head><title>Sport Questions</title></head>
<body><form runat="server"><h1>Sport Questions</h1></form></body></html>
