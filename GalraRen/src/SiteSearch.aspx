<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.SiteSearch" %>
<html><head><title>Site search</title></head>
<body><form runat="server">
<asp:Image id="imgTop" runat="server" Visible="false" />
<h1><asp:Label id="lblPageHeading" runat="server" Text="Site search" /></h1>
<asp:TextBox id="txtSearchText" runat="server" />
<asp:RadioButtonList id="RBL_SearchType" runat="server" RepeatDirection="Horizontal">
 <asp:ListItem Value="Any" Selected="True">Any word</asp:ListItem>
 <asp:ListItem Value="All">All words</asp:ListItem>
</asp:RadioButtonList>
<asp:Button id="btnSearch" runat="server" Text="Search" />
<asp:DataList id="DL_SiteSearch" runat="server">
 <ItemTemplate>
  <a href='<%# DataBinder.Eval(Container.DataItem, "PageLink") %>?ID=<%# DataBinder.Eval(Container.DataItem, "ID") %>'><%# DataBinder.Eval(Container.DataItem, "PageName") %></a><br>
  <%# DataBinder.Eval(Container.DataItem, "DisplayText") %>
 </ItemTemplate>
</asp:DataList>
</form></body></html>
