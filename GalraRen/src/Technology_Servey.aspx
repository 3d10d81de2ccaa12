<%@ Page Language="vb" AutoEventWireup="false" EnableEventValidation="false" %>
<%@ Register TagPrefix="uc" TagName="Technology_Servey" Src="Technology_Servey.ascx" %>
<script runat="server">
Sub Servey1_Added()
    lblMessage.Text = "Thank you: your survey was saved."
End Sub
Sub Servey1_Error()
    lblMessage.Text = "Your survey was not saved."
End Sub
</script>
<html><head><title>Technology Survey</title></head>
<body><form runat="server">
<h1>Technology Survey</h1>
<asp:Label id="lblMessage" runat="server" />
<uc:Technology_Servey id="Servey1" runat="server" OnServeyAdded="Servey1_Added" OnServeyError="Servey1_Error" />
</form></body></html>
