<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.CensusPage" %>
<html><head><title>Parish Census</title></head>
<body><form runat="server">
<h1>Parish Census</h1>
<table>
<tr><td>Last name</td><td><asp:TextBox id="txtLName" runat="server" /></td></tr>
<tr><th colspan="2">Head of household</th></tr>
<tr><td>First name</td><td><asp:TextBox id="txtFName1" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:TextBox id="txtAddress1" runat="server" /></td></tr>
<tr><td>Phone</td><td><asp:TextBox id="txtPhone1" runat="server" /></td></tr>
<tr><td>Place of employment</td><td><asp:TextBox id="txtEmployment1" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:TextBox id="txtEmail1" runat="server" /></td></tr>
<tr><td>Talents</td><td><asp:TextBox id="txtTalent1" runat="server" /></td></tr>
<tr><td>GalraRen graduate</td><td><asp:RadioButtonList id="rblGraduate1" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False" Selected="True">No</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>Year of graduation</td><td><asp:TextBox id="txtYrGraduate1" runat="server" /></td></tr>
<tr><td>Marital status</td><td><asp:TextBox id="txtMarital1" runat="server" /></td></tr>
<tr><th colspan="2">Spouse</th></tr>
<tr><td>First name</td><td><asp:TextBox id="txtFName2" runat="server" /></td></tr>
<tr><td>Maiden name</td><td><asp:TextBox id="txtMaidenName" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:TextBox id="txtAddress2" runat="server" /></td></tr>
<tr><td>Phone</td><td><asp:TextBox id="txtPhone2" runat="server" /></td></tr>
<tr><td>Place of employment</td><td><asp:TextBox id="txtEmployment2" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:TextBox id="txtEmail2" runat="server" /></td></tr>
<tr><td>Talents</td><td><asp:TextBox id="txtTalent2" runat="server" /></td></tr>
<tr><td>GalraRen graduate</td><td><asp:RadioButtonList id="rblGraduate2" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False" Selected="True">No</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>Year of graduation</td><td><asp:TextBox id="txtYrGraduate2" runat="server" /></td></tr>
<tr><td>Marital status</td><td><asp:TextBox id="txtMarital2" runat="server" /></td></tr>
</table>
<table>
<tr><th>Child</th><th>Age</th><th>School</th></tr>
<tr><td><asp:TextBox id="txtChild1" runat="server" /></td><td><asp:TextBox id="txtAge1" runat="server" /></td><td><asp:TextBox id="txtSchool1" runat="server" /></td></tr>
<tr><td><asp:TextBox id="txtChild2" runat="server" /></td><td><asp:TextBox id="txtAge2" runat="server" /></td><td><asp:TextBox id="txtSchool2" runat="server" /></td></tr>
<tr><td><asp:TextBox id="txtChild3" runat="server" /></td><td><asp:TextBox id="txtAge3" runat="server" /></td><td><asp:TextBox id="txtSchool3" runat="server" /></td></tr>
<tr><td><asp:TextBox id="txtChild4" runat="server" /></td><td><asp:TextBox id="txtAge4" runat="server" /></td><td><asp:TextBox id="txtSchool4" runat="server" /></td></tr>
<tr><td><asp:TextBox id="txtChild5" runat="server" /></td><td><asp:TextBox id="txtAge5" runat="server" /></td><td><asp:TextBox id="txtSchool5" runat="server" /></td></tr>
</table>
<p>Remove us from the parish list
<asp:RadioButtonList id="rblRemove" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="True">Yes</asp:ListItem><asp:ListItem Value="False" Selected="True">No</asp:ListItem></asp:RadioButtonList>
Reason <asp:TextBox id="txtReason" runat="server" /></p>
<asp:Button id="btnSave" runat="server" Text="Submit" />
</form></body></html>
