<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.ClientTopPageNew" %>
<table><tr>
<td id="ECRoomImgTD" runat="server">&#124;</td>
<td id="ECRoomTD" runat="server"><a href="Teachers/default.aspx">E-CLASSROOM</a></td>
<td id="WBulletinImgTD" runat="server">&#124;</td>
<td id="WBulletinTD" runat="server"><a href="http://www.thecatholicdirectory.com/directory.cfm?fuseaction=display_site_info&amp;siteid=58620">WEEKLY&nbsp;BULLETIN</a></td>
<td id="AlumniImgTD" runat="server">&#124;</td>
<td id="AlumniTD" runat="server"><a href="AlumniForm.aspx">ALUMNI</a></td>
<td><a id="smslogin" runat="server" href="http://parish-sms.example">SMS&nbsp;LOGIN</a></td>
</tr></table>
