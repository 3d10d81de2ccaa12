<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.MgrClassAssignments" %>
<html><head><title>Class Assignments</title></head>
<body><form runat="server">
<h1>Class Assignments</h1>
<asp:DataGrid id="DG_Assignments" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" PageSize="10" ShowFooter="true">
<Columns>
<asp:TemplateColumn><ItemTemplate>
<asp:CheckBox id="chkDelete" runat="server" ToolTip='<%# DataBinder.Eval(Container.DataItem, "AsignID") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:HyperLinkColumn HeaderText="Title" SortExpression="AsignTitle" DataTextField="AsignTitle" DataNavigateUrlField="AsignID" DataNavigateUrlFormatString="ClassAssignment.aspx?ID={0}" />
<asp:BoundColumn HeaderText="Subject" SortExpression="Subject" DataField="Subject" />
<asp:BoundColumn HeaderText="Start date" SortExpression="StartDate" DataField="StartDate" />
<asp:BoundColumn HeaderText="End date" SortExpression="EndDate" DataField="EndDate" />
<asp:BoundColumn HeaderText="Submit date" SortExpression="SubmitDate" DataField="SubmitDate" />
</Columns>
</asp:DataGrid>
<a href="ClassAssignment.aspx">New assignment</a>
</form></body></html>
