<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.changePassword1" %>
<html><head><title>Login</title></head>
<body><form runat="server">
<h1>Login</h1>
<table>
<tr><td>User name</td><td><asp:TextBox id="txtUserName" runat="server" />
 <asp:RequiredFieldValidator id="rfvUserName" runat="server" ControlToValidate="txtUserName" ErrorMessage="Required" /></td></tr>
<tr><td>Password</td><td><asp:TextBox id="txtPassword" runat="server" TextMode="Password" />
 <asp:RequiredFieldValidator id="rfvPassword" runat="server" ControlToValidate="txtPassword" ErrorMessage="Required" /></td></tr>
<tr><td></td><td><asp:Button id="btnLogin" runat="server" Text="Login" OnClick="btnLogin_Click" /></td></tr>
</table>
<asp:Label id="lblMsg" runat="server" />
</form></body></html>
