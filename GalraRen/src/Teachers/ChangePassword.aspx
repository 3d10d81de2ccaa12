<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.ChangePassword" %>
<%@ Register TagPrefix="uc1" TagName="ChangeTeacherPass" Src="ChangeTeacherPass.ascx" %>
<html><head><title>Change password</title></head>
<body><form runat="server">
<h1>Change password</h1>
<uc1:ChangeTeacherPass id="ChangeTeacherPass1" runat="server" />
<p><a href="TeacherHome.aspx">Teacher's home</a></p>
</form></body></html>
