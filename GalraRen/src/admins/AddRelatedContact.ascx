<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.AddRelatedContact" %>
Heading <asp:TextBox id="txtHeading" runat="server" />
Information <asp:TextBox id="txtInfo" runat="server" />
<asp:Button id="btnSave" runat="server" Text="Add Contact" />
<asp:Label id="lblErrorMsg" runat="server" ForeColor="Red" Visible="False" />
