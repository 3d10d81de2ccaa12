<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.ViewCensus" %>
<%@ Register TagPrefix="uc" TagName="CensusView" Src="CensusView.ascx" %>
<html><head><title>Census</title></head>
<body><form runat="server">
<h1>Census</h1>
<uc:CensusView id="CensusView1" runat="server" />
</form></body></html>
