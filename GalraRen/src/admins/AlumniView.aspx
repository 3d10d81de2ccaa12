<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="AlumniView" Src="alumnicensusview.ascx" %>
<script runat="server">
Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    AlumniView1.AlumniID = CInt(Request("ID"))
    MyBase.OnLoad(e)
End Sub
</script>
<html><head><title>Alumnus</title></head>
<body><form runat="server">
<h1>Alumnus</h1>
<uc:AlumniView id="AlumniView1" runat="server" />
</form></body></html>
