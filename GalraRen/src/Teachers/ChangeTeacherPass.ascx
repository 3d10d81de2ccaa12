<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.ChangeTeacherPass" %>
<table>
<tr><td>Old password</td><td><asp:TextBox id="txtOldPass" runat="server" TextMode="Password" /></td></tr>
<tr><td>New password</td><td><asp:TextBox id="txtNewPass" runat="server" TextMode="Password" /></td></tr>
<tr><td>Confirm password</td><td><asp:TextBox id="txtConfPass" runat="server" TextMode="Password" /></td></tr>
<tr><td></td><td><asp:Button id="btnSave" runat="server" Text="Change password" /></td></tr>
</table>
<asp:Label id="lblErrorMsg" runat="server" Visible="False" />
