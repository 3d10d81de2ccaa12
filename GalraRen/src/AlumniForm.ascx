<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.AlumniForm" %>
<script type="text/javascript">
function same_as_permanent_address() {
  var pairs = [['<%= txtPAddress1.ClientID %>', '<%= txtCAddress1.ClientID %>'], ['<%= txtPAddress2.ClientID %>', '<%= txtCAddress2.ClientID %>'],
    ['<%= txtPCity.ClientID %>', '<%= txtCCity.ClientID %>'], ['<%= txtPState.ClientID %>', '<%= txtCState.ClientID %>'],
    ['<%= txtPZipcode.ClientID %>', '<%= txtCZipcode.ClientID %>'], ['<%= txtPCountry.ClientID %>', '<%= txtCCountry.ClientID %>']];
  if (document.getElementById('<%= chkSameasPermanent.ClientID %>').checked)
    for (var i = 0; i < pairs.length; i++) document.getElementById(pairs[i][1]).value = document.getElementById(pairs[i][0]).value;
  return true;
}
</script>
<table>
<tr><td>Last name</td><td><asp:TextBox id="txtLName" runat="server" /> <asp:Label id="lblLastNameError" runat="server" Visible="False" Text="Please enter your last name." /></td></tr>
<tr><td>First name</td><td><asp:TextBox id="txtFName" runat="server" /> <asp:Label id="lblFirstNameError" runat="server" Visible="False" Text="Please enter your first name." /></td></tr>
<tr><td>Maiden name</td><td><asp:TextBox id="txtMaidenName" runat="server" /></td></tr>
<tr><td>Year of graduation</td><td><asp:TextBox id="txtGraduationYear" runat="server" /> <asp:Label id="lblGraduationYearError" runat="server" Visible="False" Text="Please enter the year you graduated." /></td></tr>
<tr><td>Phone</td><td>(<asp:TextBox id="txtPhone_Code" runat="server" MaxLength="3" Columns="3" />) <asp:TextBox id="txtPhone" runat="server" /> <asp:Label id="lblPhoneError" runat="server" Visible="False" Text="Please enter your phone number." /></td></tr>
<tr><td>E-mail</td><td><asp:TextBox id="txtEmail" runat="server" /> <asp:Label id="lblEmailError" runat="server" Visible="False" Text="Please enter your e-mail address." /></td></tr>
<tr><th colspan="2">Permanent address</th></tr>
<tr><td>Address</td><td><asp:TextBox id="txtPAddress1" runat="server" /><br /><asp:TextBox id="txtPAddress2" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox id="txtPCity" runat="server" /></td></tr>
<tr><td>State</td><td><asp:TextBox id="txtPState" runat="server" /></td></tr>
<tr><td>Zip code</td><td><asp:TextBox id="txtPZipcode" runat="server" /></td></tr>
<tr><td>Country</td><td><asp:TextBox id="txtPCountry" runat="server" /></td></tr>
<tr><th colspan="2">Current address <asp:CheckBox id="chkSameasPermanent" runat="server" Text="Same as permanent" /></th></tr>
<tr><td>Address</td><td><asp:TextBox id="txtCAddress1" runat="server" /><br /><asp:TextBox id="txtCAddress2" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox id="txtCCity" runat="server" /></td></tr>
<tr><td>State</td><td><asp:TextBox id="txtCState" runat="server" /></td></tr>
<tr><td>Zip code</td><td><asp:TextBox id="txtCZipcode" runat="server" /></td></tr>
<tr><td>Country</td><td><asp:TextBox id="txtCCountry" runat="server" /></td></tr>
<tr><td>High school</td><td><asp:TextBox id="txtHighSchool" runat="server" /> <asp:Label id="lblHighSchoolError" runat="server" Visible="False" Text="Please enter your high school." /></td></tr>
<tr><td>College</td><td><asp:TextBox id="txtGraduationCollege" runat="server" /> <asp:Label id="lblGraduationCollege" runat="server" Visible="False" Text="Please enter your college." /></td></tr>
<tr><td>Comments</td><td><asp:TextBox id="txtComment" runat="server" TextMode="MultiLine" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Submit" />
