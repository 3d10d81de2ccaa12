<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.MgrTeachers" %>
<html><head><title>Teachers</title></head>
<body><form runat="server">
<h1>Teachers</h1>
<asp:DataGrid id="DG_Teachers" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" AllowSorting="True" ShowFooter="True">
 <Columns>
  <asp:TemplateColumn>
   <ItemTemplate>
    <asp:CheckBox id="chkSelect" runat="server" ToolTip='<%# DataBinder.Eval(Container.DataItem, "LoginName") %>' />
   </ItemTemplate>
  </asp:TemplateColumn>
  <asp:BoundColumn DataField="LoginName" HeaderText="Login" SortExpression="LoginName" />
  <asp:BoundColumn DataField="LastName" HeaderText="Last name" SortExpression="LastName" />
  <asp:BoundColumn DataField="FirstName" HeaderText="First name" SortExpression="FirstName" />
  <asp:BoundColumn DataField="GradeLevel" HeaderText="Grade" SortExpression="GradeLevel" />
  <asp:BoundColumn DataField="Room" HeaderText="Room" SortExpression="Room" />
 </Columns>
 <PagerStyle Mode="NumericPages" />
</asp:DataGrid>
<asp:LinkButton id="lnkExport" runat="server" Visible="False" />
</form></body></html>
