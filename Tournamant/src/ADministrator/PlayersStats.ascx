<%@ Control Language="C#" AutoEventWireup="false" Inherits="Tourny.Tourny.TeamStats" %>
<table>
<tr><td>Team A</td><td><asp:TextBox id="TeamA" runat="server" /></td><td>Points</td><td><asp:TextBox id="PointsA" runat="server" />
<asp:RegularExpressionValidator id="RegularExpressionValidator1" runat="server" ControlToValidate="PointsA" ValidationExpression="\d+" ErrorMessage="Points must be a number" /></td></tr>
<tr><td>Team B</td><td><asp:TextBox id="TeamB" runat="server" /></td><td>Points</td><td><asp:TextBox id="PointsB" runat="server" />
<asp:RegularExpressionValidator id="RegularExpressionValidator2" runat="server" ControlToValidate="PointsB" ValidationExpression="\d+" ErrorMessage="Points must be a number" /></td></tr>
</table>
<asp:Button id="btnTeam" runat="server" Text="Save" />
<asp:Label id="Confirmation" runat="server" ForeColor="Red" />
<h3>Team A players</h3>
<asp:DataGrid id="TeamaGrid" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateColumn HeaderText="No."><ItemTemplate>
<%# DataBinder.Eval(Container.DataItem, "SrNo") %>
<asp:TextBox id="CIDA" runat="server" style="display:none" Text='<%# DataBinder.Eval(Container.DataItem, "CoachID") %>' />
<asp:TextBox id="PIDA" runat="server" style="display:none" Text='<%# DataBinder.Eval(Container.DataItem, "PID") %>' />
</ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="PlayerName" HeaderText="Player" />
<asp:TemplateColumn HeaderText="Field goals attempted"><ItemTemplate><asp:TextBox id="GAttempA" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "GAttemp") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Field goals made"><ItemTemplate><asp:TextBox id="GMade" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "GMade") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Assists"><ItemTemplate><asp:TextBox id="APlayer" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "APlayer") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Free throws attempted"><ItemTemplate><asp:TextBox id="FThrowAA" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "FThrowA") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Free throws made"><ItemTemplate><asp:TextBox id="FThrowMA" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "FThrowM") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Steals"><ItemTemplate><asp:TextBox id="TotalSA" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "TotalSA") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Blocks"><ItemTemplate><asp:TextBox id="BlockedA" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "BlockedA") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Rebounds"><ItemTemplate><asp:TextBox id="ReboundsA" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "ReboundsA") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Minutes"><ItemTemplate><asp:TextBox id="PlayingA" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "PlayingA") %>' /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<h3>Team B players</h3>
<asp:DataGrid id="TeambGrid" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateColumn HeaderText="No."><ItemTemplate>
<%# DataBinder.Eval(Container.DataItem, "SrNo") %>
<asp:TextBox id="CIDB" runat="server" style="display:none" Text='<%# DataBinder.Eval(Container.DataItem, "CoachID") %>' />
<asp:TextBox id="PIDB" runat="server" style="display:none" Text='<%# DataBinder.Eval(Container.DataItem, "PID") %>' />
</ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="PlayerName" HeaderText="Player" />
<asp:TemplateColumn HeaderText="Field goals attempted"><ItemTemplate><asp:TextBox id="GAttempB" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "GAttemp") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Field goals made"><ItemTemplate><asp:TextBox id="GMadeB" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "GMade") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Assists"><ItemTemplate><asp:TextBox id="BPlayer" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "APlayer") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Free throws attempted"><ItemTemplate><asp:TextBox id="FThrowB" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "FThrowA") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Free throws made"><ItemTemplate><asp:TextBox id="FThrowMB" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "FThrowM") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Steals"><ItemTemplate><asp:TextBox id="TotalSB" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "TotalSA") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Blocks"><ItemTemplate><asp:TextBox id="BlockedB" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "BlockedA") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Rebounds"><ItemTemplate><asp:TextBox id="ReboundsB" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "ReboundsA") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Minutes"><ItemTemplate><asp:TextBox id="PlayingB" runat="server" Columns="3" Text='<%# DataBinder.Eval(Container.DataItem, "PlayingA") %>' /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Button id="btnPlayers" runat="server" Text="Save player stats" />
