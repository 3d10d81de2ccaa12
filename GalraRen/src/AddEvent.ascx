<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.AddEvent" %>
<asp:TextBox id="txtEventMsg" runat="server" TextMode="MultiLine" Rows="3" Columns="40" />
<asp:Button id="btnSave" runat="server" Text="Add Event" />
<asp:Label id="lblErrorMsg" runat="server" ForeColor="Red" Visible="False" />
