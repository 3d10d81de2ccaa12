<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="ViewAssignments" Src="ViewAssignments.ascx" %>
<script runat="server">
Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    ViewAssignments1.ClassID = CInt(Request("ID"))
    MyBase.OnLoad(e)
End Sub
</script>
<html><head><title>Class Assignments</title></head>
<body><form runat="server">
<h1>Class Assignments</h1>
<asp:Label id="lblBody" runat="server" Visible="False" />
<uc:ViewAssignments id="ViewAssignments1" runat="server" />
</form></body></html>
