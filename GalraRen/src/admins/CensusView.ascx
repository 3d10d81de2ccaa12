<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.CensusView" %>
<asp:Label id="lblError" runat="server" Visible="False" />
<asp:Panel id="pnlViewCensus" runat="server">
<h3>First adult</h3>
<table>
<tr><td>Last name</td><td><asp:Label id="lblLName" runat="server" /></td></tr>
<tr><td>First name</td><td><asp:Label id="lblFName1" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:Label id="lblAddress1" runat="server" /></td></tr>
<tr><td>Phone</td><td><asp:Label id="lblPhone1" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:Label id="lblEmail1" runat="server" /></td></tr>
<tr><td>Place of employment</td><td><asp:Label id="lblEmployment1" runat="server" /></td></tr>
<tr><td>Job title</td><td><asp:Label id="lblJobTitle1" runat="server" /></td></tr>
<tr><td>Talents</td><td><asp:Label id="lblTalent1" runat="server" /></td></tr>
<tr><td>GalraRen graduate</td><td><asp:Label id="lblGraduate1" runat="server" Text="No" /></td></tr>
<tr><td>Year graduated</td><td><asp:Label id="lblYrGraduate1" runat="server" /></td></tr>
<tr><td>Marital status</td><td><asp:Label id="lblMarital1" runat="server" /></td></tr>
</table>
<h3>Second adult</h3>
<table>
<tr><td>First name</td><td><asp:Label id="lblFName2" runat="server" /></td></tr>
<tr><td>Maiden name</td><td><asp:Label id="lblMaidenName" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:Label id="lblAddress2" runat="server" /></td></tr>
<tr><td>Phone</td><td><asp:Label id="lblPhone2" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:Label id="lblEmail2" runat="server" /></td></tr>
<tr><td>Place of employment</td><td><asp:Label id="lblEmployment2" runat="server" /></td></tr>
<tr><td>Job title</td><td><asp:Label id="lblJobTitle2" runat="server" /></td></tr>
<tr><td>Talents</td><td><asp:Label id="lblTalent2" runat="server" /></td></tr>
<tr><td>GalraRen graduate</td><td><asp:Label id="lblGraduate2" runat="server" Text="No" /></td></tr>
<tr><td>Year graduated</td><td><asp:Label id="lblYrGraduate2" runat="server" /></td></tr>
<tr><td>Marital status</td><td><asp:Label id="lblMarital2" runat="server" /></td></tr>
</table>
<h3>Children</h3>
<table>
<tr><th>Name</th><th>Age</th><th>School</th></tr>
<tr><td><asp:Label id="lblChild1" runat="server" /></td><td><asp:Label id="lblAge1" runat="server" /></td><td><asp:Label id="lblSchool1" runat="server" /></td></tr>
<tr><td><asp:Label id="lblChild2" runat="server" /></td><td><asp:Label id="lblAge2" runat="server" /></td><td><asp:Label id="lblSchool2" runat="server" /></td></tr>
<tr><td><asp:Label id="lblChild3" runat="server" /></td><td><asp:Label id="lblAge3" runat="server" /></td><td><asp:Label id="lblSchool3" runat="server" /></td></tr>
<tr><td><asp:Label id="lblChild4" runat="server" /></td><td><asp:Label id="lblAge4" runat="server" /></td><td><asp:Label id="lblSchool4" runat="server" /></td></tr>
<tr><td><asp:Label id="lblChild5" runat="server" /></td><td><asp:Label id="lblAge5" runat="server" /></td><td><asp:Label id="lblSchool5" runat="server" /></td></tr>
</table>
<p><asp:Label id="lblLeftTitle" runat="server" /> <asp:Label id="lblReason" runat="server" /></p>
</asp:Panel>
