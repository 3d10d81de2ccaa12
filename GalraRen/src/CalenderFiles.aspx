<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="CalenderFiles" Src="CalenderFiles.ascx" %>
<script runat="server">
Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    CalenderFiles1.ClassID = CInt(Request("ID"))
    MyBase.OnLoad(e)
End Sub
</script>
<html><head><title>Class Calendar Files</title></head>
<body><form runat="server">
<h1>Class Calendar Files</h1>
<uc:CalenderFiles id="CalenderFiles1" runat="server" />
</form></body></html>
