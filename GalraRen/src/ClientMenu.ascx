<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.ClientMenu" %>
<table><tr><td id="menuDiv" runat="server"></td></tr></table>
