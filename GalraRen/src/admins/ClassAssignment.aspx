<%@ Page Language="vb" AutoEventWireup="false" ValidateRequest="false" Inherits="GalraRen.ClassAssignment" %>
<%@ Register TagPrefix="ewe" Namespace="EasyWebEditorControl" Assembly="EasyWebEditorControl" %>
<html><head><title>Class Assignment</title></head>
<body><form runat="server" enctype="multipart/form-data">
<asp:Label id="lblMessage" runat="server" />
<asp:Label id="lblAsignID" runat="server" Visible="False" />
<asp:Label id="lblError" runat="server" />
<table>
<tr><td>Title</td><td><asp:TextBox id="txtTitle" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("AsignTitle") %>' /></td></tr>
<tr><td>Subject</td><td><asp:TextBox id="txtSubject" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("Subject") %>' /></td></tr>
<tr><td>Start date</td><td><asp:TextBox id="txtStartDate" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("StartDate") %>' /></td></tr>
<tr><td>End date</td><td><asp:TextBox id="txtEndDate" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("EndDate") %>' /></td></tr>
<tr><td>Submit date</td><td><asp:TextBox id="txtSubmitDate" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("SubmitDate") %>' /></td></tr>
<tr><td>Attachment</td><td><input type="file" id="AttachementFile" runat="server" />
<asp:Panel id="pnlAttachment" runat="server" Visible="False">
<asp:ImageButton id="imgbtnAttachement" runat="server" ImageUrl="../images/file.gif" AlternateText="Open" />
<asp:LinkButton id="lnkAttachment" runat="server" />
<asp:LinkButton id="lnkRemoveAttachment" runat="server" Text="Remove" />
</asp:Panel></td></tr>
</table>
<ewe:EasyWebEdit id="EWE" runat="server" FileManager="~/FileManager.aspx" FileUploadDir="/Uploads" AllowFileUpload="true" AllowDirectoryCreation="true" AllowFileDeletion="true" MaxUploadSize="1048576" />
<asp:Button id="btnNewAssignment" runat="server" Text="Save" />
<asp:HyperLink id="hlnkViewAllAssignments" runat="server" NavigateUrl="ClassAssignments.aspx" Text="All assignments" />
<asp:LinkButton id="lnkBack2eClass" runat="server" Text="Back to the class page" />
</form></body></html>
