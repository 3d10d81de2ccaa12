<%@ Page Language="vb" AutoEventWireup="false" Inherits="GalraRen.ClassCalender" %>
<%@ Register TagPrefix="uc1" TagName="AddEvent" Src="../AddEvent.ascx" %>
<html><head><title>Class calendar</title></head>
<body><form runat="server">
<h1>Class calendar</h1>
<asp:Label id="lblID" runat="server" Visible="False" />
<asp:Calendar id="ECalender" runat="server" />
<asp:DataList id="EventList" runat="server" DataSource='<%# DsEvents1 %>' DataMember="GetEvents">
<ItemTemplate>
<asp:CheckBox id="chkDelete" runat="server" ToolTip='<%# DataBinder.Eval(Container.DataItem, "EventID") %>' />
<%# DataBinder.Eval(Container.DataItem, "Details") %>
<asp:LinkButton id="lnkDeleteSelected" runat="server" CommandName="DeleteSelected" Text="Delete selected" />
</ItemTemplate>
</asp:DataList>
<h2>Add an event</h2>
<uc1:AddEvent id="AddEvent1" runat="server" />
<h2>Calendar files</h2>
<%  dirDataReader = getTeacherCalenderDir()
    If dirDataReader.Read() Then
        getFiles(dirDataReader("id"))
        While resultFiles.Read() %>
<a href="ClassCalender.aspx?down_file=<%= resultFiles("id") %>"><%= resultFiles("filename") %></a>
<a href="ClassCalender.aspx?del_file=<%= resultFiles("id") %>" onclick="return confirm('Delete this file?')">Delete</a><br>
<%      End While
        resultFiles.Close()
    End If
    dirDataReader.Close() %>
<p>Name: <asp:TextBox id="display_name1" runat="server" />
File: <input type="file" id="uploadedFile1" runat="server" />
<asp:Button id="upload_files" runat="server" Text="Upload" /></p>
</form></body></html>
