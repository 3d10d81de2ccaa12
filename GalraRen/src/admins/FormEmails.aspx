<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="FormEmails" Src="FormEmails.ascx" %>
<html><head><title>Form e-mails and CYO lists</title></head>
<body><form runat="server">
<h1>Form e-mails and CYO lists</h1>
<h2>Notice e-mails</h2>
<table>
<tr><td>Census</td><td><uc:FormEmails id="Census" runat="server" FormType="Census" /></td></tr>
<tr><td>Alumni</td><td><uc:FormEmails id="Alumni" runat="server" FormType="Alumni" /></td></tr>
<tr><td>Picnic</td><td><uc:FormEmails id="Picnic" runat="server" FormType="Picnic" /></td></tr>
<tr><td>Technology survey</td><td><uc:FormEmails id="Servey" runat="server" FormType="Servey" /></td></tr>
<tr><td>Parent volunteers</td><td><uc:FormEmails id="Volunteer" runat="server" FormType="Volunteer" /></td></tr>
<tr><td>Coaches</td><td><uc:FormEmails id="Coach" runat="server" FormType="Coach" /></td></tr>
<tr><td>CYO</td><td><uc:FormEmails id="CYO" runat="server" FormType="CYO" /></td></tr>
<tr><td>Sports evaluation</td><td><uc:FormEmails id="SportsEval" runat="server" FormType="SportsEval" /></td></tr>
</table>
<h2>CYO drop-down lists</h2>
<table>
<tr><td>Sports</td><td><uc:FormEmails id="CYOSportsDDL" runat="server" FormType="CYOSportsDDL" /></td></tr>
<tr><td>Seasons</td><td><uc:FormEmails id="CYOSeasonDDL" runat="server" FormType="CYOSeasonDDL" /></td></tr>
<tr><td>Grades</td><td><uc:FormEmails id="CYOGradeDDL" runat="server" FormType="CYOGradeDDL" /></td></tr>
</table>
</form></body></html>
