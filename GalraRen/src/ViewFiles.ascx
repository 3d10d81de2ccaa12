<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.ViewFiles" %>
<% If Not resultDirs Is Nothing Then
    While resultDirs.Read() %>
<h3><%= Server.HtmlEncode(resultDirs("name")) %> (<%= getFileCount(resultDirs("id")) %>)</h3>
<ul>
<%      getFiles(resultDirs("id"))
        While resultFiles.Read() %>
<li><a href="?ID=<%= ClassID %>&amp;down_file=<%= resultFiles("id") %>"><%= Server.HtmlEncode(resultFiles("filename")) %></a></li>
<%      End While
        resultFiles.Close() %>
</ul>
<%  End While
    resultDirs.Close()
End If %>
