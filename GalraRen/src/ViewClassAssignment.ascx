<%@ Control Language="vb" AutoEventWireup="false" Inherits="GalraRen.ViewClassAssignment" %>
<h2><asp:Label id="txtTitle" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("AsignTitle") %>' /></h2>
<table>
<tr><td>Subject</td><td><asp:Label id="txtSubject" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("Subject") %>' /></td></tr>
<tr><td>Start</td><td><asp:Label id="txtStartDate" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("StartDate") %>' /></td></tr>
<tr><td>End</td><td><asp:Label id="txtEndDate" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("EndDate") %>' /></td></tr>
<tr><td>Submit by</td><td><asp:Label id="txtSubmitDate" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("SubmitDate") %>' /></td></tr>
</table>
<asp:Label id="lblDetails" runat="server" Text='<%# DsClassAssignments1.Tables(0).Rows(0)("AssignmentHTML") %>' />
<p><asp:ImageButton id="imgbtnAttachement" runat="server" ImageUrl="images/file.gif" AlternateText="Attachment" />
<asp:LinkButton id="lnkAttachment" runat="server" /></p>
