<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.SchViewCalender" %>
<%@ Register TagPrefix="uc" TagName="AddEvent" Src="../AddEvent.ascx" %>
<html><head><title>Calendar</title></head>
<body><form runat="server" enctype="multipart/form-data">
<a href="default.aspx">Administration</a>
<asp:DataList id="dlChildPages" runat="server" RepeatDirection="Horizontal" DataSource='<%# DsChildPageLinks1 %>' DataMember="GetChildPages"><ItemTemplate>
<asp:LinkButton id="lnkChildPage" runat="server" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "ID") %>' Text='<%# DataBinder.Eval(Container.DataItem, "PageName") %>' /></ItemTemplate></asp:DataList>
<p>Page <asp:Label id="lblID" runat="server" /></p>
<asp:Image id="imgTop" runat="server" ImageUrl='<%# DsViewPage1.GetPageInfo.Rows(0)("TopPicture") %>' />
Top picture <input type="file" id="TopPicture" runat="server" />
<asp:Button id="btnTopPicUpdate" runat="server" Text="Upload" />
<asp:LinkButton id="lnkTopPicRemove" runat="server" Text="Remove" /><br />
Heading <asp:TextBox id="txtPageName" runat="server" Text='<%# DsViewPage1.GetPageInfo.Rows(0)("BodyHeading") %>' />
<asp:RequiredFieldValidator id="rfvPageName" runat="server" ControlToValidate="txtPageName" ErrorMessage="Required" />
<asp:Button id="btnUpdate" runat="server" Text="Save" />
<asp:Calendar id="ECalender" runat="server" />
<asp:DataList id="EventList" runat="server" DataSource='<%# DsEvents1 %>' DataMember="GetEvents"><ItemTemplate>
<asp:CheckBox id="chkEvent" runat="server" ToolTip='<%# DataBinder.Eval(Container.DataItem, "EventID") %>' /><%# DataBinder.Eval(Container.DataItem, "Details") %></ItemTemplate>
<FooterTemplate><asp:LinkButton id="lnkDeleteSelected" runat="server" CommandName="DeleteSelected" Text="Delete selected" /></FooterTemplate></asp:DataList>
<uc:AddEvent id="AddEvent1" runat="server" />
</form></body></html>
