<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.AdminFileManager" %>
<html><head><title>Admin files</title></head>
<body><form runat="server">
<h1>Admin files</h1>
<asp:DataList id="Directory_listing" runat="server" />
<table border="1">
<% ' A postback lists nothing: its Response.Redirect ends it, though Mono at times renders it on.
   If resultDirs IsNot Nothing Then
   While resultDirs.Read() %>
<tr><td><b><%= resultDirs("name") %></b> (<%= getFileCount(resultDirs("id")) %> files)
 <a href="AdminFileManager.aspx?del_dir=<%= resultDirs("id") %>" onclick="return confirm('Delete this folder and its files?')">Delete folder</a></td></tr>
<%   getFiles(resultDirs("id"))
     While resultFiles.Read() %>
<tr><td>&nbsp;&nbsp;<a href="AdminFileManager.aspx?down_file=<%= resultFiles("id") %>"><%= resultFiles("filename") %></a>
 <a href="AdminFileManager.aspx?del_file=<%= resultFiles("id") %>" onclick="return confirm('Delete this file?')">Delete</a></td></tr>
<%   End While
     resultFiles.Close()
   End While
   resultDirs.Close()
   End If %>
</table>
<h2>New folder</h2>
<p>Name: <asp:TextBox id="FolderNameTB" runat="server" />
 <asp:RequiredFieldValidator id="RFV1" runat="server" ControlToValidate="FolderNameTB" ValidationGroup="folder" ErrorMessage="Required" />
 Description: <asp:TextBox id="FolderDescTB" runat="server" />
 <asp:TextBox id="Textbox1" runat="server" Visible="False" />
 <asp:Button id="NewFolderBtn" runat="server" Text="Make folder" ValidationGroup="folder" />
 <span id="ErrorLbl" runat="server"></span></p>
<h2>Upload files</h2>
<p>Folder: <asp:ListBox id="dirid" runat="server" Rows="1" />
 <asp:RequiredFieldValidator id="Requiredfieldvalidator1" runat="server" ControlToValidate="dirid" ValidationGroup="upload" ErrorMessage="Choose a folder" /></p>
<table>
<tr><th>Name</th><th>File</th></tr>
<tr><td><asp:TextBox id="display_name1" runat="server" /></td><td><input type="file" id="uploadedFile1" runat="server" /></td></tr>
<tr><td><asp:TextBox id="display_name2" runat="server" /></td><td><input type="file" id="uploadedFile2" runat="server" /></td></tr>
<tr><td><asp:TextBox id="display_name3" runat="server" /></td><td><input type="file" id="uploadedFile3" runat="server" /></td></tr>
<tr><td><asp:TextBox id="display_name4" runat="server" /></td><td><input type="file" id="uploadedFile4" runat="server" /></td></tr>
<tr><td><asp:TextBox id="display_name5" runat="server" /></td><td><input type="file" id="uploadedFile5" runat="server" /></td></tr>
</table>
<asp:Button id="upload_files" runat="server" Text="Upload" ValidationGroup="upload" />
</form></body></html>
