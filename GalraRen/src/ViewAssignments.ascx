<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.ViewAssignments" %>
<asp:DataGrid id="DG_ClassAssignments" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="5" AllowSorting="True">
<PagerStyle Mode="NumericPages" />
<SelectedItemStyle Font-Bold="True" />
<Columns>
<asp:TemplateColumn HeaderText="Assignment" SortExpression="AsignTitle"><ItemTemplate>
<asp:LinkButton id="lnkSelect" runat="server" CommandName="SelectAssignment" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "AsignID") %>' Text='<%# DataBinder.Eval(Container.DataItem, "AsignTitle") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn HeaderText="Subject" DataField="Subject" SortExpression="Subject" />
<asp:BoundColumn HeaderText="Start" DataField="StartDate" SortExpression="StartDate" />
<asp:BoundColumn HeaderText="End" DataField="EndDate" SortExpression="EndDate" />
<asp:BoundColumn HeaderText="Submit by" DataField="SubmitDate" SortExpression="SubmitDate" />
</Columns>
</asp:DataGrid>
<asp:Panel id="pnlDetail" runat="server" Visible="False">
<asp:Label id="lblDetails" runat="server" />
<asp:Panel id="pnlAttachment" runat="server" Visible="False">
Attachment: <asp:ImageButton id="imgbtnAttachement" runat="server" ImageUrl="images/file.gif" AlternateText="Attachment" />
<asp:LinkButton id="lnkAttachment" runat="server" />
</asp:Panel>
</asp:Panel>
