<%@ Control Language="C#" AutoEventWireup="false" Inherits="Tournamant.ViewSchedule" %>
<asp:DataGrid id="ScheduleGrid" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="SrNo" HeaderText="No." />
<asp:BoundColumn DataField="Match" HeaderText="Match" />
<asp:BoundColumn DataField="DateTime" HeaderText="Date" />
<asp:BoundColumn DataField="Vennue" HeaderText="Venue" />
<asp:BoundColumn DataField="TeamOne" HeaderText="Team one" />
<asp:BoundColumn DataField="PointsTeamA" HeaderText="Points" />
<asp:BoundColumn DataField="TeamTwo" HeaderText="Team two" />
<asp:BoundColumn DataField="PointsTeamB" HeaderText="Points" />
<asp:BoundColumn DataField="Winner" HeaderText="Winner" />
</Columns>
</asp:DataGrid>
<asp:Button id="update" runat="server" Visible="false" />
