<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.TournamentEntryPage" %>
<ul>
<li><asp:HyperLink id="Schedule" runat="server" NavigateUrl="/Tourny/WebForm1.aspx" Text="Tournament schedule" /></li>
<li><asp:HyperLink id="CoachSignUp" runat="server" NavigateUrl="/Tourny/CoachSignUp.aspx" Text="Coach sign-up" /></li>
</ul>
