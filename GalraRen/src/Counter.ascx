<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.Counter" %>
<asp:Label id="lblCounter" runat="server" />
