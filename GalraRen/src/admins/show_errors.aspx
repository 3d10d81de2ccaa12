<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.show_errors" %>
<html><head><title>Errors</title></head>
<body><form runat="server">
<h1>Errors</h1>
<asp:DataGrid id="DataGrid1" runat="server" />
<asp:Button id="btnClearErrors" runat="server" Text="Clear errors" />
</form></body></html>
