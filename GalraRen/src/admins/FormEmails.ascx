<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.FormEmails" %>
<asp:TextBox id="txtEmails" runat="server" TextMode="MultiLine" Rows="2" Columns="60" />
<asp:Button id="Update" runat="server" Text="Update" />
