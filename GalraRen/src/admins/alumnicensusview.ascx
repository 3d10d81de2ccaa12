<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.AlumniView" %>
<asp:Label id="lblError" runat="server" Visible="False" />
<asp:Panel id="pnlViewCensus" runat="server">
<table>
<tr><td>Last name</td><td><asp:Label id="lblLName" runat="server" /></td></tr>
<tr><td>First name</td><td><asp:Label id="lblFName" runat="server" /></td></tr>
<tr><td>Maiden name</td><td><asp:Label id="lblMaidenName" runat="server" /></td></tr>
<tr><td>Year graduated</td><td><asp:Label id="lblYrGraduate" runat="server" /></td></tr>
<tr><td>Phone</td><td><asp:Label id="lblPhone" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:Label id="lblEmail" runat="server" /></td></tr>
<tr><td>Permanent address</td><td><asp:Label id="lblPAddress1" runat="server" /></td></tr>
<tr><td></td><td><asp:Label id="lblPAddress2" runat="server" /></td></tr>
<tr><td>City</td><td><asp:Label id="lblPCity" runat="server" /></td></tr>
<tr><td>State</td><td><asp:Label id="lblPState" runat="server" /></td></tr>
<tr><td>Zip code</td><td><asp:Label id="lblPZipcode" runat="server" /></td></tr>
<tr><td>Country</td><td><asp:Label id="lblPCountry" runat="server" /></td></tr>
<tr><td>Current address</td><td><asp:Label id="lblCAddress1" runat="server" /></td></tr>
<tr><td></td><td><asp:Label id="lblCAddress2" runat="server" /></td></tr>
<tr><td>City</td><td><asp:Label id="lblCCity" runat="server" /></td></tr>
<tr><td>State</td><td><asp:Label id="lblCState" runat="server" /></td></tr>
<tr><td>Zip code</td><td><asp:Label id="lblCZipcode" runat="server" /></td></tr>
<tr><td>Country</td><td><asp:Label id="lblCCountry" runat="server" /></td></tr>
<tr><td>Comments</td><td><asp:Label id="lblComments" runat="server" /></td></tr>
</table>
</asp:Panel>
