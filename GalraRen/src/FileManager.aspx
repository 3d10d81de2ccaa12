<%@ Page Language="C#" AutoEventWireup="false" Inherits="EasyWebEditor.FileManager" %>
<html><head><title>Select a file</title></head>
<body><form runat="server" enctype="multipart/form-data">
<asp:ImageButton id="GoRoot" runat="server" ImageUrl="images/folder.gif" AlternateText="Root" />
<asp:ImageButton id="UpBtn" runat="server" ImageUrl="images/folder.gif" AlternateText="Up" />
<asp:Label id="Header" runat="server" />
<asp:TextBox id="setRootTxt" runat="server" Visible="false" />
<asp:DataGrid id="dgFSList" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" PageSize="10">
<PagerStyle Mode="NumericPages" />
<Columns>
<asp:TemplateColumn SortExpression="IsFile"><ItemTemplate><asp:Image id="imgFSObject" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="File name" SortExpression="FileName">
<ItemTemplate>
<asp:LinkButton id="lbFileName" runat="server" CommandName="FSOClick" /></ItemTemplate>
<EditItemTemplate>
<asp:TextBox id="txtNewName" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "FileName") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Size" SortExpression="Size"><ItemTemplate><asp:Label id="lblSize" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Modified" SortExpression="Modified"><ItemTemplate><asp:Label id="lbModified" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Action">
<ItemTemplate>
<asp:LinkButton id="imbDel" runat="server" CommandName="Del" Text="Delete" />
<asp:LinkButton id="imbRen" runat="server" CommandName="Rename" Text="Rename" />
<asp:LinkButton id="lbView" runat="server" Text="View" /></ItemTemplate>
<EditItemTemplate>
<asp:LinkButton id="lbUpdate" runat="server" CommandName="Update" Text="Update" />
<asp:LinkButton id="lbCancel" runat="server" CommandName="Cancel" Text="Cancel" /></EditItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Image id="imgFSObject" runat="server" Visible="false" />
<asp:Image id="imgPreview" runat="server" style="visibility:hidden" />
<asp:Image id="imgPreview2" runat="server" Visible="false" />
<asp:Label id="FileName" runat="server" Text="Name:" /> <asp:Label id="lblFileName" runat="server" />
<asp:Label id="FileModified" runat="server" Text="Modified:" /> <asp:Label id="lblFileModified" runat="server" />
<asp:Label id="FileSize" runat="server" Text="Size:" /> <asp:Label id="lblFileSize" runat="server" />
<asp:PlaceHolder id="UploadArea" runat="server">
<p>Upload a file: <input type="file" id="fileToUpload" runat="server" />
<asp:ImageButton id="ibUpload" runat="server" ImageUrl="images/file.gif" AlternateText="Upload" /></p>
</asp:PlaceHolder>
<asp:PlaceHolder id="CreateDirArea" runat="server">
<p>Create new folder: <asp:TextBox id="NewFolderText" runat="server" />
<asp:ImageButton id="ibNewFolder" runat="server" ImageUrl="images/folder.gif" AlternateText="New folder" /></p>
</asp:PlaceHolder>
</form></body></html>
