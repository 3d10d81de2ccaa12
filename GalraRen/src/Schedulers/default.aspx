<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.Schedulers_Default" %>
<%@ Register TagPrefix="uc1" TagName="AddEvent" Src="../AddEvent.ascx" %>
<html><head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title>Schedule</title></head>
<body><form runat="server">
<h1>Schedule</h1>
<asp:Label id="lblID" runat="server" Visible="False" />
<asp:Calendar id="ECalender" runat="server" Width="100%" />
<asp:DataList id="EventList" runat="server" DataSource="<%# DsEvents1 %>" DataMember="GetEvents">
<ItemTemplate> <asp:CheckBox id="chkSelect" runat="server" ToolTip='<%# DataBinder.Eval(Container.DataItem, "EventID") %>' />
<%# Server.HtmlEncode(DataBinder.Eval(Container.DataItem, "Details").ToString()) %></ItemTemplate>
<FooterTemplate><asp:LinkButton id="lnkDeleteSelected" runat="server" CommandName="DeleteSelected" Text="Delete selected" /></FooterTemplate>
</asp:DataList>
<uc1:AddEvent id="AddEvent1" runat="server" />
</form></body></html>
