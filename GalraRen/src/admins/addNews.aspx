<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.addNews" %>
<html><head><title>News item</title></head>
<body><form runat="server">
<h1>News item</h1>
<table id="NewsTable" runat="server">
<tr><td id="addNewsHeading" runat="server" colspan="2"></td></tr>
<tr><td>Date (MM/dd/yyyy)</td><td><asp:TextBox id="dateTB" runat="server" />
 <asp:RequiredFieldValidator id="Requiredfieldvalidator1" runat="server" ControlToValidate="dateTB" ErrorMessage="Required" Display="Dynamic" />
 <asp:RegularExpressionValidator id="RegularExpressionValidator1" runat="server" ControlToValidate="dateTB" ValidationExpression="\d{2}/\d{2}/\d{4}" ErrorMessage="Use MM/dd/yyyy" Display="Dynamic" /></td></tr>
<tr><td>Title</td><td><asp:TextBox id="titleTB" runat="server" Columns="60" />
 <asp:RequiredFieldValidator id="RequiredFieldValidator5" runat="server" ControlToValidate="titleTB" ErrorMessage="Required" /></td></tr>
<tr><td>Source link</td><td><asp:TextBox id="sourceLinkTB" runat="server" Columns="60" /></td></tr>
<tr><td>Summary</td><td><asp:TextBox id="summaryTB" runat="server" TextMode="MultiLine" Rows="3" Columns="60" />
 <asp:RequiredFieldValidator id="RequiredFieldValidator12" runat="server" ControlToValidate="summaryTB" ErrorMessage="Required" /></td></tr>
<tr><td>Details</td><td><asp:TextBox id="DetailsTB" runat="server" TextMode="MultiLine" Rows="8" Columns="60" /></td></tr>
<tr><td>Type</td><td><asp:DropDownList id="NewsTypeDDL" runat="server">
 <asp:ListItem Value="boosters">Boosters</asp:ListItem>
 <asp:ListItem Value="home">Home</asp:ListItem>
 <asp:ListItem Value="school">School</asp:ListItem>
 <asp:ListItem Value="church">Church</asp:ListItem>
 <asp:ListItem Value="cevent">Church event</asp:ListItem>
 <asp:ListItem Value="sevent">School event</asp:ListItem>
 <asp:ListItem Value="both">Home and school</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td></td><td><asp:Button id="SaveBtn" runat="server" Text="Save" /></td></tr>
</table>
<asp:Label id="Message" runat="server" />
</form></body></html>
