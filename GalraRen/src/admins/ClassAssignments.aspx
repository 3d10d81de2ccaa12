<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.ClassAssignments" %>
<html><head><title>Class Assignments</title></head>
<body><form runat="server">
<h1>Class Assignments</h1>
<asp:DataGrid id="DG_Assignments" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="10" ShowFooter="True">
<Columns>
<asp:TemplateColumn><ItemTemplate>
<asp:CheckBox id="chkDelete" runat="server" ToolTip='<%# DataBinder.Eval(Container.DataItem, "AsignID") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:HyperLinkColumn HeaderText="Title" SortExpression="AsignTitle" DataTextField="AsignTitle" DataNavigateUrlField="AsignID" DataNavigateUrlFormatString="ClassAssignment.aspx?AsignID={0}" />
<asp:BoundColumn HeaderText="Subject" SortExpression="Subject" DataField="Subject" />
<asp:BoundColumn HeaderText="Start date" SortExpression="StartDate" DataField="StartDate" />
<asp:BoundColumn HeaderText="End date" SortExpression="EndDate" DataField="EndDate" />
<asp:BoundColumn HeaderText="Submit date" SortExpression="SubmitDate" DataField="SubmitDate" />
</Columns>
</asp:DataGrid>
<asp:HyperLink id="hlnkNewAssignment" runat="server" NavigateUrl="ClassAssignment.aspx" Text="New assignment" />
<asp:LinkButton id="lnkBack2eClass" runat="server" Text="Back to the class page" />
</form></body></html>
