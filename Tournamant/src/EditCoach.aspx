<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tournamant.EditCoach" %>
<html><head><title>Edit coach</title></head>
<body><form runat="server">
<h1>Edit coach</h1>
<table id="CoachInfo" runat="server">
<tr><td>School name</td><td><asp:TextBox id="SchoolName" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="SchoolName" ErrorMessage="School name is required" /></td></tr>
<tr><td>Coach</td><td><asp:TextBox id="Coach" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="Coach" ErrorMessage="Coach is required" /></td></tr>
<tr><td>Grade</td><td><asp:TextBox id="Grade" runat="server" /></td></tr>
<tr><td>AB</td><td><asp:TextBox id="AB" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:TextBox id="Address" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox id="City" runat="server" /></td></tr>
<tr><td>Zip</td><td><asp:TextBox id="Zip" runat="server" /></td></tr>
<tr><td>E-mail</td><td><asp:TextBox id="Email" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator3" runat="server" ControlToValidate="Email" ErrorMessage="E-mail is required" />
<asp:RegularExpressionValidator id="RegularExpressionValidator1" runat="server" ControlToValidate="Email" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="E-mail is not valid" /></td></tr>
<tr><td>Password</td><td><asp:TextBox id="Password" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator4" runat="server" ControlToValidate="Password" ErrorMessage="Password is required" /></td></tr>
<tr><td>Confirm password</td><td><asp:TextBox id="ConfirmPassword" runat="server" />
<asp:RequiredFieldValidator id="Requiredfieldvalidator5" runat="server" ControlToValidate="ConfirmPassword" ErrorMessage="Confirm the password" />
<asp:CompareValidator id="CompareValidator1" runat="server" ControlToValidate="ConfirmPassword" ControlToCompare="Password" ErrorMessage="The passwords differ" /></td></tr>
<tr><td>Home phone</td><td><asp:TextBox id="HomePhone" runat="server" /></td></tr>
<tr><td>Cell phone</td><td><asp:TextBox id="CellPhone" runat="server" /></td></tr>
<tr><td>Signature</td><td><asp:TextBox id="Signature" runat="server" /></td></tr>
</table>
<table id="GridTab" runat="server"><tr><td>
<asp:DataGrid id="Players" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="SrNo" HeaderText="No." />
<asp:TemplateColumn HeaderText="Player name"><ItemTemplate><asp:TextBox id="PName" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "PName") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Player ID"><ItemTemplate><asp:TextBox id="PID" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Pid") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Comments"><ItemTemplate><asp:TextBox id="Comments" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Comments") %>' /><asp:TextBox id="ID" runat="server" style="display:none" Text='<%# DataBinder.Eval(Container.DataItem, "id") %>' /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</td></tr></table>
<asp:Button id="Button2" runat="server" Text="Save" />
<asp:Label id="Confirmation" runat="server" ForeColor="Red" />
</form></body></html>
