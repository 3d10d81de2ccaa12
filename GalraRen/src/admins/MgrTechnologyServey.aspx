<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.MgrTechnologyServey" %>
<%@ Register TagPrefix="uc" TagName="Counter" Src="../Counter.ascx" %>
<html><head><title>Technology survey</title></head>
<body><form runat="server">
<h1>Technology survey</h1>
<asp:LinkButton id="lnkExport" runat="server" Text="Export to CSV" />
<asp:DataGrid id="DG_Servey" runat="server" AutoGenerateColumns="False" AllowSorting="True">
 <Columns>
  <asp:BoundColumn DataField="FirstName" HeaderText="First name" SortExpression="FirstName" />
  <asp:BoundColumn DataField="LastName" HeaderText="Last name" SortExpression="LastName" />
  <asp:TemplateColumn HeaderText="Question 1" SortExpression="Question1">
   <ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Question1") %><br><asp:Label id="txtQuestion1" runat="server" /></ItemTemplate>
  </asp:TemplateColumn>
  <asp:TemplateColumn HeaderText="Question 2" SortExpression="Question2">
   <ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Question2") %><br><asp:Label id="txtQuestion2" runat="server" /></ItemTemplate>
  </asp:TemplateColumn>
  <asp:TemplateColumn HeaderText="Question 3" SortExpression="Question3">
   <ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Question3") %><br><asp:Label id="txtQuestion3" runat="server" /></ItemTemplate>
  </asp:TemplateColumn>
  <asp:TemplateColumn HeaderText="Question 4" SortExpression="Question4">
   <ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Question4") %><br><asp:Label id="txtQuestion4" runat="server" /></ItemTemplate>
  </asp:TemplateColumn>
  <asp:BoundColumn DataField="Question5" HeaderText="Recommendation" SortExpression="Question5" />
 </Columns>
</asp:DataGrid>
<uc:Counter id="Counter1" runat="server" />
</form></body></html>
