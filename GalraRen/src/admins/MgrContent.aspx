<%@ Page Language="vb" AutoEventWireup="false" ValidateRequest="false" Inherits="GalraRen.ViewChildPageContacts" %>
<%@ Register TagPrefix="ewe" Namespace="EasyWebEditorControl" Assembly="EasyWebEditorControl" %>
<%@ Register TagPrefix="uc" TagName="AddRelatedContact" Src="AddRelatedContact.ascx" %>
<%@ Register TagPrefix="uc" TagName="AddRelatedLinks" Src="AddRelatedLinks.ascx" %>
<%@ Register TagPrefix="uc" TagName="Counter" Src="../Counter.ascx" %>
<html><head><title>Manage Content</title></head>
<body><form runat="server" enctype="multipart/form-data">
<a href="default.aspx">Administration</a>
<asp:DataList id="dlSubPages" runat="server" RepeatDirection="Horizontal" DataSource='<%# DsChildPageLinks1 %>' DataMember="GetChildPages"><ItemTemplate>
<asp:LinkButton id="lnkSubPage" runat="server" CommandName="ParentPageName" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "ID") %>' Text='<%# DataBinder.Eval(Container.DataItem, "PageName") %>' CssClass="nav1linkoff" /></ItemTemplate></asp:DataList>
<p>Page <asp:Label id="lblPageID" runat="server" Text='<%# DsViewPage1.GetPageInfo.Rows(0)("ID") %>' />
<asp:Label id="lblPageHeading" runat="server" Visible="False" Text='<%# DsViewPage1.GetPageInfo.Rows(0)("PageName") %>' /></p>
<table><tr><td valign="top">
<asp:DataGrid id="DataGrid2" runat="server" AutoGenerateColumns="False" ShowHeader="False" DataSource='<%# DsViewChildPages1 %>' DataMember="GetChildPages">
<Columns><asp:HyperLinkColumn DataTextField="PageName" DataNavigateUrlField="ID" DataNavigateUrlFormatString="MgrContent.aspx?Level=1&amp;ID={0}" /></Columns>
</asp:DataGrid>
<asp:HyperLink id="hlnkManageLinks" runat="server" NavigateUrl="#" Text="Manage Links" />
</td><td valign="top">
<asp:Panel id="TopPanel" runat="server" Visible="False">
<asp:Image id="imgTop" runat="server" ImageUrl='<%# DsViewPage1.GetPageInfo.Rows(0)("TopPicture") %>' />
Top picture <input type="file" id="TopPicture" runat="server" />
<asp:Button id="btnTopPicUpdate" runat="server" Text="Upload" />
<asp:LinkButton id="lnkTopPicRemove" runat="server" Text="Remove" />
</asp:Panel>
<asp:Panel id="pnlPageHeading" runat="server" Visible="False">
Page name <asp:TextBox id="txtPageName" runat="server" Text='<%# DsViewPage1.GetPageInfo.Rows(0)("PageName") %>' /><br />
Heading <asp:TextBox id="txtPageHeading" runat="server" Text='<%# DsViewPage1.GetPageInfo.Rows(0)("BodyHeading") %>' />
</asp:Panel>
<asp:DropDownList id="DDL_Teachers" runat="server" AutoPostBack="True" Visible="False" />
<asp:LinkButton id="lnkClassAssignments" runat="server" Text="Class Assignments" Visible="False" />
<asp:LinkButton id="lnkViewCalendar" runat="server" Text="Class Calendar" Visible="False" />
<asp:Panel id="pnlPageBodyLeft" runat="server" Visible="False">
<ewe:EasyWebEdit id="EWE1" runat="server" Visible="False" FileManager="~/FileManager.aspx" FileUploadDir="/Uploads" AllowFileUpload="true" AllowDirectoryCreation="true" AllowFileDeletion="true" MaxUploadSize="1048576" />
<asp:Button id="btnUpdate" runat="server" Text="Save Page" />
</asp:Panel>
</td><td valign="top">
<asp:Panel id="RightPanel" runat="server" Visible="False">
<asp:Image id="imgRight" runat="server" ImageUrl='<%# DsViewPage1.GetPageInfo.Rows(0)("RightPicture") %>' /><br />
Right picture <input type="file" id="RightPicture" runat="server" /><br />
Caption <asp:TextBox id="txtImageDesc" runat="server" Text='<%# DsViewPage1.GetPageInfo.Rows(0)("RightPicDesc") %>' />
<asp:Button id="btnRightPicUpdate" runat="server" Text="Update" />
<asp:LinkButton id="lnkRightPicRemove" runat="server" Text="Remove" />
</asp:Panel>
<asp:Panel id="pnlContacts" runat="server" Visible="False">
<h3>Related contacts</h3>
<asp:DataGrid id="DG_RelatedContacts" runat="server" AutoGenerateColumns="False" DataKeyField="ID" DataSource='<%# DsGetRelatedContacts1 %>' DataMember="GetRelContacts">
<Columns>
<asp:BoundColumn HeaderText="Heading" DataField="Heading" />
<asp:BoundColumn HeaderText="Information" DataField="InfoText" />
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
<asp:ButtonColumn CommandName="Delete" Text="Delete" />
</Columns>
</asp:DataGrid>
<uc:AddRelatedContact id="AddRelContact1" runat="server" />
</asp:Panel>
<asp:Panel id="pnlLinks" runat="server" Visible="False">
<h3>Related links</h3>
<asp:DataGrid id="DG_RelatedLinks" runat="server" AutoGenerateColumns="False" DataKeyField="ID" DataSource='<%# DsContactLinks1 %>' DataMember="cmdCL_Select">
<Columns>
<asp:BoundColumn HeaderText="Link" DataField="LinkName" />
<asp:TemplateColumn HeaderText="Address">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "LinkURL") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="TextBox1" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "LinkURL") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
<asp:ButtonColumn CommandName="Delete" Text="Delete" />
</Columns>
</asp:DataGrid>
<uc:AddRelatedLinks id="AddRelLinks1" runat="server" />
</asp:Panel>
</td></tr></table>
<uc:Counter id="Counter1" runat="server" />
</form></body></html>
