<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.Calender" %>
<%@ Register TagPrefix="uc" TagName="ClientTopPageNew" Src="ClientTopPageNew.ascx" %>
<%@ Register TagPrefix="uc" TagName="ClientMenu" Src="ClientMenu.ascx" %>
<html><head><title><%# DsGetPageforBinding1.Tables(0).Rows(0)("PageName") %></title></head>
<body><form runat="server">
<uc:ClientTopPageNew id="ClientTopPageNew1" runat="server" />
<uc:ClientMenu id="ClientMenu1" runat="server" />
<asp:Image id="imgTop" runat="server" />
<table><tr><td valign="top">
<asp:DataList id="DL_SubPages" runat="server" DataSource='<%# DsGetPageInfo1 %>' DataMember="Table1"><ItemTemplate>
<asp:LinkButton id="lnkPage" runat="server" CssClass="nav1linkoff" CommandName="ParentPageName" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "ID") %>' Text='<%# DataBinder.Eval(Container.DataItem, "PageName") %>' /></ItemTemplate></asp:DataList>
<asp:DataList id="DL_LinkPages" runat="server" DataSource='<%# DsGetPageInfo1 %>' DataMember="Table2"><ItemTemplate>
<asp:LinkButton id="lnkSubPage" runat="server" CssClass="nav2linkoff" CommandName="SubPageName" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "ID") %>' Text='<%# DataBinder.Eval(Container.DataItem, "PageName") %>' />
</ItemTemplate></asp:DataList>
</td><td valign="top">
<h1><asp:Label id="lblPageHeading" runat="server" Text='<%# DsGetPageforBinding1.Tables(0).Rows(0)("PageName") %>' /></h1>
<h2><asp:Label id="lblBodyHeading" runat="server" /></h2>
<div><%# DsGetPageforBinding1.Tables(0).Rows(0)("Body") %></div>
<asp:Calendar id="EventCalender" runat="server" Visible="False" />
</td><td valign="top">
<asp:Image id="imgRight" runat="server" /><br />
<asp:Label id="lblPicDesc" runat="server" />
<asp:Repeater id="rptContacts" runat="server" DataSource='<%# DsGetRelContacts1 %>' DataMember="GetRelContacts"><ItemTemplate>
<h3><%# DataBinder.Eval(Container.DataItem, "Heading") %></h3><p><%# DataBinder.Eval(Container.DataItem, "InfoText") %></p></ItemTemplate></asp:Repeater>
<asp:Repeater id="rptLinks" runat="server" DataSource='<%# DsGetPageInfo1 %>' DataMember="Table3"><ItemTemplate>
<a href='<%# DataBinder.Eval(Container.DataItem, "LinkURL") %>'><%# DataBinder.Eval(Container.DataItem, "LinkName") %></a><br /></ItemTemplate></asp:Repeater>
</td></tr></table>
</form></body></html>
