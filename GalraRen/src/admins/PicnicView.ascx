<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.PicnicView" %>
<asp:Label id="lblError" runat="server" Visible="False" />
<asp:Panel id="pnlViewCensus" runat="server">
<table>
<tr><td>Last name</td><td><asp:Label id="lblLName" runat="server" /></td></tr>
<tr><td>Adults attending</td><td><asp:Label id="lblNoAttendingsAdult" runat="server" /></td></tr>
<tr><td>Children attending</td><td><asp:Label id="lblNoAttendingsChild" runat="server" /></td></tr>
<tr><td>Phone</td><td><asp:Label id="lblPhone" runat="server" /></td></tr>
<tr><td>Alumnus</td><td><asp:Label id="lblAlumnus" runat="server" /></td></tr>
<tr><td>Year graduated</td><td><asp:Label id="lblYrGraduate" runat="server" /></td></tr>
<tr><td>Maiden name</td><td><asp:Label id="lblMaidenName" runat="server" /></td></tr>
<tr><td>Former staff</td><td><asp:Label id="lblFormer" runat="server" /></td></tr>
<tr><td>Position</td><td><asp:Label id="lblFormerPos" runat="server" /></td></tr>
<tr><td>Years</td><td><asp:Label id="lblFormerPosYears" runat="server" /></td></tr>
<tr><td>Comments</td><td><asp:Label id="lblComments" runat="server" /></td></tr>
</table>
</asp:Panel>
