<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.CalenderFiles" %>
<% dirDataReader = getTeacherCalenderDir()
While dirDataReader.Read()
    getFiles(dirDataReader("id")) %>
<h3><%= Server.HtmlEncode(dirDataReader("name")) %></h3>
<ul>
<%  While resultFiles.Read() %>
<li><a href="?ID=<%= ClassID %>&amp;down_file=<%= resultFiles("id") %>"><%= Server.HtmlEncode(resultFiles("filename")) %></a></li>
<%  End While
    resultFiles.Close() %>
</ul>
<% End While
dirDataReader.Close() %>
