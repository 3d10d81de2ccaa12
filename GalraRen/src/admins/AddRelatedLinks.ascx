<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.AddRelatedLinks" %>
Link text <asp:TextBox id="txtLinkText" runat="server" />
Address <asp:TextBox id="txtLinkAddress" runat="server" />
<asp:Button id="btnSave" runat="server" Text="Add Link" />
<asp:Label id="lblErrorMsg" runat="server" ForeColor="Red" Visible="False" />
