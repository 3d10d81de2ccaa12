<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="TournamentEntryPage" Src="TournamentEntryPage.ascx" %>
<html><head><title>Tournament</title></head>
<body><form runat="server">
<h1>Tournament</h1>
<uc:TournamentEntryPage id="TournamentEntryPage1" runat="server" />
</form></body></html>
