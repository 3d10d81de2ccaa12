<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.changePassword1" %>
<html><head><title>Change password</title></head>
<body><form runat="server">
<h1>Change the admin password</h1>
<table>
<tr><td>Old password</td><td><asp:TextBox id="txtUserName" runat="server" TextMode="Password" />
 <asp:RequiredFieldValidator id="rfvUserName" runat="server" ControlToValidate="txtUserName" ErrorMessage="Required" /></td></tr>
<tr><td>New password</td><td><asp:TextBox id="txtPassword" runat="server" TextMode="Password" />
 <asp:RequiredFieldValidator id="rfvPassword" runat="server" ControlToValidate="txtPassword" ErrorMessage="Required" /></td></tr>
<tr><td>Confirm password</td><td><asp:TextBox id="txtConfirmPass" runat="server" TextMode="Password" />
 <asp:RequiredFieldValidator id="rfvConfirmpass" runat="server" ControlToValidate="txtConfirmPass" ErrorMessage="Required" /></td></tr>
<tr><td></td><td><asp:Button id="btnchangePassword" runat="server" Text="Change password" /></td></tr>
</table>
<asp:Label id="lblmessage" runat="server" />
<asp:Label id="lblMsg" runat="server" />
</form></body></html>
