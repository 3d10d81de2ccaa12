<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tournamant.Stats" %>
<%@ Register TagPrefix="uc" TagName="PlayersStats" Src="ADministrator/PlayersStats.ascx" %>
<html><head><title>Stats</title></head>
<body><form runat="server"><h1>Stats</h1>
<uc:PlayersStats id="PlayersStats1" runat="server" />
</form></body></html>
