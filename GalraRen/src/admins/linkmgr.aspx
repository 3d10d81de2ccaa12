<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.MgrLinks1" %>
<html><head><title>Manage Links</title></head>
<body><form runat="server">
<h1>Manage Links</h1>
<asp:Panel id="pnlError" runat="server" Visible="False"><asp:Label id="lblError" runat="server" ForeColor="Red" /></asp:Panel>
<asp:DataGrid id="DG_Links" runat="server" AutoGenerateColumns="False" DataKeyField="ID" AllowPaging="True" PageSize="10" AllowSorting="True" ShowFooter="True">
<Columns>
<asp:TemplateColumn><ItemTemplate>
<asp:CheckBox id="chkSelect" runat="server" ToolTip='<%# DataBinder.Eval(Container.DataItem, "ID") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Name" SortExpression="PageName">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "PageName") %></ItemTemplate>
<EditItemTemplate>
Name <asp:TextBox id="txtLinkName" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "PageName") %>' />
URL <asp:TextBox id="txtEditURL" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "URL") %>' />
<asp:DropDownList id="drpType" runat="server" SelectedValue='<%# If(Convert.ToString(DataBinder.Eval(Container.DataItem, "external_link")) = "External", "External", "Internal") %>'><asp:ListItem>Internal</asp:ListItem><asp:ListItem>External</asp:ListItem></asp:DropDownList>
<asp:CheckBox id="chkNewWindow" runat="server" Text="Same window" Checked='<%# DataBinder.Eval(Container.DataItem, "samewindow") %>' />
<asp:CheckBox id="chkNewMenu" runat="server" Text="Menu item" Checked='<%# DataBinder.Eval(Container.DataItem, "menuitem") %>' />
</EditItemTemplate>
<FooterTemplate>
Name <asp:TextBox id="txtNewLinkName" runat="server" />
URL <asp:TextBox id="txtNewURL" runat="server" />
<asp:DropDownList id="drpNewType" runat="server"><asp:ListItem>Internal</asp:ListItem><asp:ListItem>External</asp:ListItem></asp:DropDownList>
<asp:CheckBox id="chkWindow" runat="server" Text="Same window" />
<asp:CheckBox id="chkMenu" runat="server" Text="Menu item" />
<asp:Button id="btnInsert" runat="server" Text="Add" CommandName="Insert" />
</FooterTemplate>
</asp:TemplateColumn>
<asp:BoundColumn HeaderText="URL" DataField="URL" SortExpression="URL" ReadOnly="True" />
<asp:BoundColumn HeaderText="Type" DataField="external_link" ReadOnly="True" />
<asp:BoundColumn HeaderText="Menu" DataField="menuitem" ReadOnly="True" />
<asp:TemplateColumn><ItemTemplate>
<asp:LinkButton id="lnkUp" runat="server" Text="Up" CommandName="Up" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "ID") %>' />
<asp:LinkButton id="lnkDown" runat="server" Text="Down" CommandName="Down" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "ID") %>' />
</ItemTemplate></asp:TemplateColumn>
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
<asp:ButtonColumn CommandName="Delete" Text="Delete" />
</Columns>
</asp:DataGrid>
<asp:Button id="delselected" runat="server" Text="Delete Selected" />
<a id="A1" runat="server" href="javascript:window.close()">Close</a>
</form></body></html>
