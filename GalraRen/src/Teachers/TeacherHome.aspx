<%@ Page Language="vb" AutoEventWireup="false" %>
<html><head><title>Teacher's home</title></head>
<body>
<h1>Teacher's home</h1>
<ul>
<li><a href="ClassCalender.aspx">Class calendar</a></li>
<li><a href="ClassAssignment.aspx">New class assignment</a></li>
<li><a href="MgrClassAssignments.aspx">Class assignments</a></li>
<li><a href="TeachersFileManager.aspx">Files</a></li>
<li><a href="ChangePassword.aspx">Change password</a></li>
</ul>
</body></html>
