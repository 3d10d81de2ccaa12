<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.TeachersFileManager" %>
<html><head><title>Teachers' files</title></head>
<body><form runat="server">
<h1>Teachers' files</h1>
<asp:DataList id="Directory_listing" runat="server" />
<table border="1">
<% ' A postback lists nothing: its Response.Redirect ends it, though Mono at times renders it on.
   If resultDirs IsNot Nothing Then
   While resultDirs.Read() %>
<tr><td><b><%= resultDirs("name") %></b> (<%= getFileCount(resultDirs("id")) %> files)
 <a href="add_files.aspx?id=<%= resultDirs("id") %>">Add files</a>
 <a href="TeachersFileManager.aspx?del_dir=<%= resultDirs("id") %>" onclick="return confirm('Delete this folder and its files?')">Delete folder</a></td></tr>
<%   getFiles(resultDirs("id"))
     While resultFiles.Read() %>
<tr><td>&nbsp;&nbsp;<a href="TeachersFileManager.aspx?down_file=<%= resultFiles("id") %>"><%= resultFiles("filename") %></a>
 <a href="TeachersFileManager.aspx?del_file=<%= resultFiles("id") %>" onclick="return confirm('Delete this file?')">Delete</a></td></tr>
<%   End While
     resultFiles.Close()
   End While
   resultDirs.Close()
   End If %>
</table>
<h2>Upload files</h2>
<p>Folder: <asp:DropDownList id="dirid" runat="server" /></p>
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
