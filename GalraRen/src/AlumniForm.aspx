<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="AlumniForm" Src="AlumniForm.ascx" %>
<script runat="server">
Sub AlumniForm1_Added()
    lblMessage.Text = "Thank you: your alumni form was saved."
End Sub
Sub AlumniForm1_Error()
    lblMessage.Text = "Your alumni form was not saved."
End Sub
</script>
<html><head><title>Alumni</title></head>
<body><form runat="server">
<h1>Alumni</h1>
<asp:Label id="lblMessage" runat="server" />
<uc:AlumniForm id="AlumniForm1" runat="server" OnAlumniAdded="AlumniForm1_Added" OnAlumniError="AlumniForm1_Error" />
</form></body></html>
