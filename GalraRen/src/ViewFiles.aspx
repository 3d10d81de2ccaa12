<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="ViewFiles" Src="ViewFiles.ascx" %>
<script runat="server">
Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    ViewFiles1.ClassID = CInt(Request("ID"))
    MyBase.OnLoad(e)
End Sub
</script>
<html><head><title>Class Files</title></head>
<body><form runat="server">
<h1>Class Files</h1>
<uc:ViewFiles id="ViewFiles1" runat="server" />
</form></body></html>
