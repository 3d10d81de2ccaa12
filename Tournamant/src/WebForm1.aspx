<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tournament.WebForm1" %>
<%@ Register TagPrefix="uc" TagName="ViewSchedule" Src="ViewSchedule.ascx" %>
<%@ Register TagPrefix="uc" TagName="CoachSignUp1" Src="CoachSignUp1.ascx" %>
<html><head><title>Tournament</title></head>
<body><form runat="server"><h1>Tournament</h1>
<h2>Schedule</h2>
<uc:ViewSchedule id="ViewSchedule1" runat="server" />
<uc:CoachSignUp1 id="CoachSignUp11" runat="server" />
</form></body></html>
