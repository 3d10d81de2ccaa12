<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tournamant.TeamListing" %>
<html><head><title>Teams</title></head>
<body><form runat="server">
<h1>Teams</h1>
<asp:Label id="Confirmation" runat="server" Visible="false" />
<asp:DataGrid id="TeamNaming" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="SrNo" HeaderText="No." />
<asp:HyperLinkColumn DataTextField="SchoolName" DataNavigateUrlField="CoachID" DataNavigateUrlFormatString="EditCoach.aspx?CoachID={0}" HeaderText="School" />
<asp:BoundColumn DataField="Coach" HeaderText="Coach" />
<asp:BoundColumn DataField="City" HeaderText="City" />
<asp:BoundColumn DataField="Grade" HeaderText="Grade" />
<asp:BoundColumn DataField="CreatedDate" HeaderText="Signed up" />
<asp:TemplateColumn HeaderText="Team label"><ItemTemplate>
<asp:TextBox id="TeamLabel" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "TeamLabel") %>' />
<asp:TextBox id="CID" runat="server" style="display:none" Text='<%# DataBinder.Eval(Container.DataItem, "CoachID") %>' />
</ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate>
<asp:Button runat="server" Text="Delete" CommandName="Delete" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "CoachID") %>' />
</ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Button id="Save" runat="server" Text="Update" />
</form></body></html>
