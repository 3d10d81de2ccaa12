<%@ Page Language="vb" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="PicnicForm" Src="PicnicUserControl.ascx" %>
<script runat="server">
Sub PicnicForm1_Added()
    lblMessage.Text = "Thank you: your picnic reservation was saved."
End Sub
Sub PicnicForm1_Error()
    lblMessage.Text = "Your picnic reservation was not saved."
End Sub
</script>
<html><head><title>Picnic Reservation</title></head>
<body><form runat="server">
<h1>Picnic Reservation</h1>
<asp:Label id="lblMessage" runat="server" />
<uc:PicnicForm id="PicnicForm1" runat="server" OnPicnicAdded="PicnicForm1_Added" OnPicnicError="PicnicForm1_Error" />
</form></body></html>
