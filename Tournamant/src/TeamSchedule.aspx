<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tournamant.TeamSchedule" %>
<html><head><title>Schedule</title></head>
<body><form runat="server">
<h1>Schedule</h1>
<table>
<tr><td>Match</td><td><asp:TextBox id="Match" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="Match" ErrorMessage="Match is required" /></td></tr>
<tr><td>Date and time</td><td><asp:TextBox id="MDate" runat="server" /><asp:TextBox id="Time" runat="server" Visible="false" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="MDate" ErrorMessage="Date is required" /></td></tr>
<tr><td>Venue</td><td><asp:TextBox id="Venue" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator3" runat="server" ControlToValidate="Venue" ErrorMessage="Venue is required" /></td></tr>
</table>
<asp:Button id="btnSave" runat="server" Text="Add match" />
<asp:Label id="Confirmation" runat="server" />
<asp:DataGrid id="ScheduleGrid" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateColumn HeaderText="No."><ItemTemplate>
<%# DataBinder.Eval(Container.DataItem, "SrNo") %>
<asp:TextBox id="TextBox1" runat="server" style="display:none" Text='<%# DataBinder.Eval(Container.DataItem, "MatchID") %>' />
</ItemTemplate></asp:TemplateColumn>
<asp:HyperLinkColumn DataTextField="Match" DataNavigateUrlField="MatchID" DataNavigateUrlFormatString="Stats.aspx?MatchID={0}" HeaderText="Match" />
<asp:BoundColumn DataField="DateTime" HeaderText="Date" />
<asp:BoundColumn DataField="Vennue" HeaderText="Venue" />
<asp:TemplateColumn HeaderText="Teams"><ItemTemplate>
<asp:DropDownList id="TeamA" runat="server" /> vs <asp:DropDownList id="TeamB" runat="server" />
</ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate>
<asp:Button runat="server" Text="Delete" CommandName="Delete" CausesValidation="false" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "MatchID") %>' />
</ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Button id="update" runat="server" Text="Update teams" CausesValidation="false" />
</form></body></html>
