<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.PicnicForm" %>
<table>
<tr><td>Last name</td><td><asp:TextBox id="txtLName" runat="server" /> <asp:Label id="lblLastNameError" runat="server" Visible="False" Text="Please enter your last name." /></td></tr>
<tr><td>Adults attending</td><td><asp:TextBox id="txtNoAttendingAdult" runat="server" /></td></tr>
<tr><td>Children attending</td><td><asp:TextBox id="txtNoAttendingChild" runat="server" /> <asp:Label id="lblNumberAttending" runat="server" Visible="False" Text="Please enter how many will attend." /></td></tr>
<tr><td>Phone</td><td>(<asp:TextBox id="txtPhone_Code" runat="server" MaxLength="3" Columns="3" />) <asp:TextBox id="txtPhone" runat="server" /> <asp:Label id="lblPhoneError" runat="server" Visible="False" Text="Please enter your phone number." /></td></tr>
<tr><td>GalraRen alumnus</td><td><asp:RadioButtonList id="rblAlumns" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="YES">Yes</asp:ListItem><asp:ListItem Value="NO" Selected="True">No</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>Year of graduation</td><td><asp:TextBox id="txtGraduationYear" runat="server" /> <asp:Label id="lblGraduationYearError" runat="server" Visible="False" Text="Please enter the year you graduated." /></td></tr>
<tr><td>Maiden name</td><td><asp:TextBox id="txtMaidName" runat="server" /></td></tr>
<tr><td>Former staff</td><td><asp:RadioButtonList id="rblFormer" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="YES">Yes</asp:ListItem><asp:ListItem Value="NO" Selected="True">No</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>Position</td><td><asp:TextBox id="txtPosition" runat="server" /> <asp:Label id="lblPositionError" runat="server" Visible="False" Text="Please enter your position." /></td></tr>
<tr><td>Years</td><td><asp:TextBox id="txtPosYears" runat="server" /> <asp:Label id="lblPosYearsError" runat="server" Visible="False" Text="Please enter your years of service." /></td></tr>
<tr><td>Comments</td><td><asp:TextBox id="txtComment" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Reserve" />
