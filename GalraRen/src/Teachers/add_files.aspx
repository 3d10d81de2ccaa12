<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.add_files" %>
<html><head><title>Add files</title></head>
<body><form runat="server">
<h1>Add files</h1>
<table>
<tr><th>Name</th><th>File</th></tr>
<tr><td><asp:TextBox id="display_name1" runat="server" /></td><td><input type="file" id="uploadedFile1" runat="server" /></td></tr>
<tr><td><asp:TextBox id="display_name2" runat="server" /></td><td><input type="file" id="uploadedFile2" runat="server" /></td></tr>
<tr><td><asp:TextBox id="display_name3" runat="server" /></td><td><input type="file" id="uploadedFile3" runat="server" /></td></tr>
<tr><td><asp:TextBox id="display_name4" runat="server" /></td><td><input type="file" id="uploadedFile4" runat="server" /></td></tr>
<tr><td><asp:TextBox id="display_name5" runat="server" /></td><td><input type="file" id="uploadedFile5" runat="server" /></td></tr>
</table>
<asp:Button id="upload_files" runat="server" Text="Upload" />
</form></body></html>
