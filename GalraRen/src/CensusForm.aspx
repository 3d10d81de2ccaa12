<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="CensusForm" Src="CensusForm.ascx" %>
<script runat="server">
Sub CensusForm1_Added()
    lblMessage.Text = "Thank you: your census form was saved."
End Sub
Sub CensusForm1_Error()
    lblMessage.Text = "Your census form was not saved."
End Sub
</script>
<html><head><title>Parish Census</title></head>
<body><form runat="server">
<h1>Parish Census</h1>
<asp:Label id="lblMessage" runat="server" />
<uc:CensusForm id="CensusForm1" runat="server" OnCensusAdded="CensusForm1_Added" OnCensusError="CensusForm1_Error" />
</form></body></html>
