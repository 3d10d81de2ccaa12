<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="ViewClassAssignment" Src="ViewClassAssignment.ascx" %>
<html><head><title>Class Assignment</title></head>
<body><form runat="server">
<uc:ViewClassAssignment id="ViewClassAssignment1" runat="server" />
</form></body></html>
