Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for a page that edits one content page, chosen by the ID and Level query values. On
''' the first request it fills typed data sets for the page, its related contacts and links, and the
''' child-page lists of its ancestors, then binds them all with Page.DataBind. The edit handlers
''' write to the database and then, in most paths, call GetContactData and GetData again so the
''' controls are rebound from fresh data. All commands share the one Conn field: handlers open it
''' when it is closed, and Page_Unload disposes it.
''' </summary>
Public Class ViewChildPageContacts1
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Protected WithEvents daContactLinks As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents DsContactLinks1 As GalraRen.dsContactLinks
    ''' <summary>
    ''' Connection shared by every adapter and ad hoc command on the page. Its string comes from the
    ''' sConnection app setting. Handlers open it on demand and leave it open, and Page_Unload
    ''' disposes it.
    ''' </summary>
    Protected WithEvents Conn As System.Data.SqlClient.SqlConnection
    Protected WithEvents cmdCL_Select As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdCL_Update As System.Data.SqlClient.SqlCommand
    Protected WithEvents daChildPageLinks As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdCPL_Select As System.Data.SqlClient.SqlCommand
    Protected WithEvents daViewPage As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdVP_Select As System.Data.SqlClient.SqlCommand
    Protected WithEvents daViewChildPages As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents daParentPage As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdPP_Select As System.Data.SqlClient.SqlCommand
    Protected WithEvents DsViewChildPages1 As GalraRen.dsViewChildPages
    Protected WithEvents DsViewPage1 As GalraRen.dsViewPage
    Protected WithEvents DsParentPage1 As GalraRen.dsParentPage
    Protected WithEvents DsChildPageLinks1 As GalraRen.dsChildPageLinks
    Protected WithEvents txtPageName As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdCL_Delete As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Holds the page's related contacts from GetRelContacts. The contact grid handlers execute its
    ''' DeleteCommand and UpdateCommand directly, using values taken from the grid row.
    ''' </summary>
    Protected WithEvents daRelatedContacts As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlInsertCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlUpdateCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlDeleteCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents DsGetRelatedContacts1 As GalraRen.dsGetRelatedContacts
    Protected WithEvents btnTopPicUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents TopPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents TopPicture As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents pnlPageHeading As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlPageBodyLeft As System.Web.UI.WebControls.Panel
    Protected WithEvents RightPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents imgRight As System.Web.UI.WebControls.Image
    Protected WithEvents txtImageDesc As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnRightPicUpdate As System.Web.UI.WebControls.Button
    Protected WithEvents RightPicture As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents DataGrid2 As System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnUpdate As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Holds the current page ID as text. The update, picture, teacher and Manage Links code all
    ''' convert it to Integer, so it must contain a number before those handlers run.
    ''' </summary>
    Protected WithEvents lblPageID As System.Web.UI.WebControls.Label
    Protected WithEvents DG_RelatedLinks As System.Web.UI.WebControls.DataGrid
    Protected WithEvents DG_RelatedContacts As System.Web.UI.WebControls.DataGrid
    Protected WithEvents AddRelContact1 As GalraRen.AddRelatedContact
    Protected WithEvents pnlLinks As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlContacts As System.Web.UI.WebControls.Panel
    Protected WithEvents imgTop As System.Web.UI.WebControls.Image
    Protected WithEvents lnkTopPicRemove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRightPicRemove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblPageHeading As System.Web.UI.WebControls.Label
    Protected WithEvents txtPageHeading As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Lists teachers for Class pages. A placeholder item at index 0 is treated by
    ''' SelectedIndexChanged as clearing the assignment.
    ''' </summary>
    Protected WithEvents DDL_Teachers As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkClassAssignments As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewCalendar As System.Web.UI.WebControls.LinkButton
    Protected WithEvents hlnkManageLinks As System.Web.UI.WebControls.HyperLink
    Protected WithEvents AddRelLinks1 As GalraRen.AddRelatedLinks
    Protected WithEvents SqlSelectCommand2 As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Rich-text editor whose HTMLValue is loaded from the page's Body on the first request and
    ''' written back by btnUpdate_Click.
    ''' </summary>
    Protected WithEvents EWE As EasyWebEditorControl.EasyWebEdit
    Protected WithEvents DropDownList1 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Counter1 As GalraRen.Counter

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daContactLinks = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdCL_Delete = New System.Data.SqlClient.SqlCommand
        Me.Conn = New System.Data.SqlClient.SqlConnection
        Me.cmdCL_Select = New System.Data.SqlClient.SqlCommand
        Me.cmdCL_Update = New System.Data.SqlClient.SqlCommand
        Me.DsContactLinks1 = New GalraRen.dsContactLinks
        Me.daChildPageLinks = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdCPL_Select = New System.Data.SqlClient.SqlCommand
        Me.daViewPage = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdVP_Select = New System.Data.SqlClient.SqlCommand
        Me.daViewChildPages = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand2 = New System.Data.SqlClient.SqlCommand
        Me.daParentPage = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdPP_Select = New System.Data.SqlClient.SqlCommand
        Me.DsViewChildPages1 = New GalraRen.dsViewChildPages
        Me.DsViewPage1 = New GalraRen.dsViewPage
        Me.DsParentPage1 = New GalraRen.dsParentPage
        Me.DsChildPageLinks1 = New GalraRen.dsChildPageLinks
        Me.daRelatedContacts = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlDeleteCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlInsertCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand
        Me.DsGetRelatedContacts1 = New GalraRen.dsGetRelatedContacts
        CType(Me.DsContactLinks1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsViewChildPages1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsViewPage1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsParentPage1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsChildPageLinks1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsGetRelatedContacts1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'daContactLinks
        '
        Me.daContactLinks.DeleteCommand = Me.cmdCL_Delete
        Me.daContactLinks.SelectCommand = Me.cmdCL_Select
        Me.daContactLinks.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "cmdCL_Select", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("Page_ID", "Page_ID"), New System.Data.Common.DataColumnMapping("LinkName", "LinkName"), New System.Data.Common.DataColumnMapping("LinkURL", "LinkURL"), New System.Data.Common.DataColumnMapping("LinkPic", "LinkPic")})})
        Me.daContactLinks.UpdateCommand = Me.cmdCL_Update
        '
        'cmdCL_Delete
        '
        Me.cmdCL_Delete.CommandText = "[cmdCL_Delete]"
        Me.cmdCL_Delete.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdCL_Delete.Connection = Me.Conn
        Me.cmdCL_Delete.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdCL_Delete.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_ID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'Conn
        '
        Me.Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        '
        'cmdCL_Select
        '
        Me.cmdCL_Select.CommandText = "[cmdCL_Select]"
        Me.cmdCL_Select.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdCL_Select.Connection = Me.Conn
        Me.cmdCL_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdCL_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'cmdCL_Update
        '
        Me.cmdCL_Update.CommandText = "[cmdCL_Update]"
        Me.cmdCL_Update.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdCL_Update.Connection = Me.Conn
        Me.cmdCL_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdCL_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LinkName", System.Data.SqlDbType.VarChar, 255, "LinkName"))
        Me.cmdCL_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LinkURL", System.Data.SqlDbType.VarChar, 255, "LinkURL"))
        Me.cmdCL_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LinkPic", System.Data.SqlDbType.VarChar, 255, "LinkPic"))
        Me.cmdCL_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Original_ID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "ID", System.Data.DataRowVersion.Current, Nothing))
        '
        'DsContactLinks1
        '
        Me.DsContactLinks1.DataSetName = "dsContactLinks"
        Me.DsContactLinks1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'daChildPageLinks
        '
        Me.daChildPageLinks.SelectCommand = Me.cmdCPL_Select
        Me.daChildPageLinks.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetChildPages", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")})})
        '
        'cmdCPL_Select
        '
        Me.cmdCPL_Select.CommandText = "[GetChildPages]"
        Me.cmdCPL_Select.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdCPL_Select.Connection = Me.Conn
        Me.cmdCPL_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdCPL_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'daViewPage
        '
        Me.daViewPage.SelectCommand = Me.cmdVP_Select
        Me.daViewPage.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetPageInfo", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")})})
        '
        'cmdVP_Select
        '
        Me.cmdVP_Select.CommandText = "[GetPageInfo]"
        Me.cmdVP_Select.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdVP_Select.Connection = Me.Conn
        Me.cmdVP_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdVP_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'daViewChildPages
        '
        Me.daViewChildPages.SelectCommand = Me.SqlSelectCommand2
        Me.daViewChildPages.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetChildPages1", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID"), New System.Data.Common.DataColumnMapping("RightPicDesc", "RightPicDesc"), New System.Data.Common.DataColumnMapping("PageType", "PageType"), New System.Data.Common.DataColumnMapping("CanDelete", "CanDelete")})})
        '
        'SqlSelectCommand2
        '
        Me.SqlSelectCommand2.CommandText = "[GetChildPages1]"
        Me.SqlSelectCommand2.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlSelectCommand2.Connection = Me.Conn
        Me.SqlSelectCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlSelectCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'daParentPage
        '
        Me.daParentPage.SelectCommand = Me.cmdPP_Select
        Me.daParentPage.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetPageInfo", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")})})
        '
        'cmdPP_Select
        '
        Me.cmdPP_Select.CommandText = "[GetPageInfo]"
        Me.cmdPP_Select.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdPP_Select.Connection = Me.Conn
        Me.cmdPP_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdPP_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'DsViewChildPages1
        '
        Me.DsViewChildPages1.DataSetName = "dsViewChildPages"
        Me.DsViewChildPages1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'DsViewPage1
        '
        Me.DsViewPage1.DataSetName = "dsViewPage"
        Me.DsViewPage1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'DsParentPage1
        '
        Me.DsParentPage1.DataSetName = "dsParentPage"
        Me.DsParentPage1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'DsChildPageLinks1
        '
        Me.DsChildPageLinks1.DataSetName = "dsChildPageLinks"
        Me.DsChildPageLinks1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'daRelatedContacts
        '
        Me.daRelatedContacts.DeleteCommand = Me.SqlDeleteCommand1
        Me.daRelatedContacts.InsertCommand = Me.SqlInsertCommand1
        Me.daRelatedContacts.SelectCommand = Me.SqlSelectCommand1
        Me.daRelatedContacts.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetRelContacts", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("Page_ID", "Page_ID"), New System.Data.Common.DataColumnMapping("Heading", "Heading"), New System.Data.Common.DataColumnMapping("InfoText", "InfoText")})})
        Me.daRelatedContacts.UpdateCommand = Me.SqlUpdateCommand1
        '
        'SqlDeleteCommand1
        '
        Me.SqlDeleteCommand1.CommandText = "[DelRelContacts]"
        Me.SqlDeleteCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlDeleteCommand1.Connection = Me.Conn
        Me.SqlDeleteCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlDeleteCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ContactID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "ID", System.Data.DataRowVersion.Original, Nothing))
        '
        'SqlInsertCommand1
        '
        Me.SqlInsertCommand1.CommandText = "[InsRelContacts]"
        Me.SqlInsertCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlInsertCommand1.Connection = Me.Conn
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "Page_ID", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Heading", System.Data.SqlDbType.VarChar, 255, "Heading"))
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@InfoText", System.Data.SqlDbType.VarChar, 255, "InfoText"))
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "[GetRelContacts]"
        Me.SqlSelectCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlSelectCommand1.Connection = Me.Conn
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'SqlUpdateCommand1
        '
        Me.SqlUpdateCommand1.CommandText = "[SetRelContacts]"
        Me.SqlUpdateCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlUpdateCommand1.Connection = Me.Conn
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ContactID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "ID", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Heading", System.Data.SqlDbType.VarChar, 255, "Heading"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@InfoText", System.Data.SqlDbType.VarChar, 255, "InfoText"))
        '
        'DsGetRelatedContacts1
        '
        Me.DsGetRelatedContacts1.DataSetName = "dsGetRelatedContacts"
        Me.DsGetRelatedContacts1.Locale = New System.Globalization.CultureInfo("en-US")
        CType(Me.DsContactLinks1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsViewChildPages1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsViewPage1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsParentPage1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsChildPageLinks1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsGetRelatedContacts1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region
    ''' <summary>
    ''' InitializeComponent must run first because it creates Conn, the adapters and the data sets
    ''' that every later handler uses. The connection string is then set again from the same
    ''' sConnection setting.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        Dim sConnection As String
        sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        Try
            Conn.ConnectionString = sConnection
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the data sets for the requested page and binds the whole page. It climbs the ParentID
    ''' chain from the ID query value. The child-page list (DsViewChildPages1) is filled for the
    ''' ancestor Level steps up, and the link list (DsChildPageLinks1) for the ancestor Level + 1
    ''' steps up. Contact links and page info are always read for the ID itself. For example, with
    ''' Level=2 and ID 50, whose parent is 40, grandparent 30 and great-grandparent 20, child pages
    ''' are read for 30 and child links for 20.
    ''' </summary>
    Private Sub GetData()
        ' A missing Level converts to 0 and so takes the final Else branch; a value that is not a
        ' number makes CType throw.
        If CType(Request("Level"), Integer) = 4 Then


            ' Level 4 climbs four steps before the child-page fill; each step reads one ParentID
            ' with ExecuteScalar.
            Dim lcmd As New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer), Conn)
            Dim lid As Integer
            ' The open-on-demand block is repeated before each query because Conn may still be
            ' closed at first use. Once opened, it stays open for the rest of the request.
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            ' If no row has that ID, ExecuteScalar returns Nothing and CType gives 0, so the
            ' following queries look up page 0.
            lid = CType(lcmd.ExecuteScalar, Integer)

            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)

            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)

            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)


            ' After four steps lid holds the great-great-grandparent of ID, whose children feed
            ' the child-page list.
            daViewChildPages.SelectCommand.Parameters("@PageID").Value = lid

            daViewChildPages.Fill(DsViewChildPages1)


            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            ' One more step up gives the ancestor whose child links are loaded into
            ' DsChildPageLinks1.
            lid = CType(lcmd.ExecuteScalar, Integer)
            daChildPageLinks.SelectCommand.Parameters("@PageID").Value = lid
            daChildPageLinks.Fill(DsChildPageLinks1)

            ' Contact links and page info are read for the requested page itself, not for an
            ' ancestor.
            daContactLinks.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daContactLinks.Fill(DsContactLinks1)
            daViewPage.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daViewPage.Fill(DsViewPage1)
        ElseIf CType(Request("Level"), Integer) = 3 Then
            ' Level 3 climbs three steps for the child-page list and a fourth for the child links.
            Dim lcmd As New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer), Conn)
            Dim lid As Integer
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)

            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)

            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)
            daViewChildPages.SelectCommand.Parameters("@PageID").Value = lid
            daViewChildPages.Fill(DsViewChildPages1)
            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)
            daChildPageLinks.SelectCommand.Parameters("@PageID").Value = lid
            daChildPageLinks.Fill(DsChildPageLinks1)

            daContactLinks.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daContactLinks.Fill(DsContactLinks1)
            daViewPage.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daViewPage.Fill(DsViewPage1)
        ElseIf CType(Request("Level"), Integer) = 2 Then
            ' Level 2 climbs two steps for the child-page list and a third for the child links.
            Dim lcmd As New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer), Conn)
            Dim lid As Integer
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)
            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)
            daViewChildPages.SelectCommand.Parameters("@PageID").Value = lid
            daViewChildPages.Fill(DsViewChildPages1)
            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)
            daChildPageLinks.SelectCommand.Parameters("@PageID").Value = lid
            daChildPageLinks.Fill(DsChildPageLinks1)

            daContactLinks.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daContactLinks.Fill(DsContactLinks1)
            daViewPage.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daViewPage.Fill(DsViewPage1)

        ElseIf CType(Request("Level"), Integer) = 1 Then
            ' Level 1 fills the child-page list from the direct parent and the child links from
            ' the grandparent.
            Dim lcmd As New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer), Conn)
            Dim lid As Integer
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)
            daViewChildPages.SelectCommand.Parameters("@PageID").Value = lid
            daViewChildPages.Fill(DsViewChildPages1)
            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & lid, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)
            daChildPageLinks.SelectCommand.Parameters("@PageID").Value = lid
            daChildPageLinks.Fill(DsChildPageLinks1)
            lcmd = New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer), Conn)
            If Conn.State = ConnectionState.Closed Then Conn.Open()
            lid = CType(lcmd.ExecuteScalar, Integer)
            daContactLinks.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daContactLinks.Fill(DsContactLinks1)
            daViewPage.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daViewPage.Fill(DsViewPage1)
        Else

            ' Any other Level, including 0 or missing, reads page info and child pages for the
            ' page itself and child links for its parent, so it climbs only one step.
            daViewPage.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daViewPage.Fill(DsViewPage1)


            Dim lcmd As New SqlClient.SqlCommand("Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer), Conn)
            Dim lid As Integer
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            lid = CType(lcmd.ExecuteScalar, Integer)
            daChildPageLinks.SelectCommand.Parameters("@PageID").Value = lid
            daChildPageLinks.Fill(DsChildPageLinks1)
            daViewChildPages.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daViewChildPages.Fill(DsViewChildPages1)
            daContactLinks.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
            daContactLinks.Fill(DsContactLinks1)
        End If
        ' Binds every data-bound control on the page at once. The data sets filled here and by
        ' GetContactData must therefore all be loaded before this call.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the related-contacts set for the ID query value. Callers run it before GetData because
    ''' GetData ends with Page.DataBind, which binds the contacts grid from this set.
    ''' </summary>
    Private Sub GetContactData()
        daRelatedContacts.SelectCommand.Parameters("@PageID").Value = CType(Request("ID"), Integer)
        daRelatedContacts.Fill(DsGetRelatedContacts1)
    End Sub

    ''' <summary>
    ''' Sets up the page on each request: the visitor counter, the calendar redirect for Level 2
    ''' calendar pages, the user controls' page ID and the delete confirmations. On the first
    ''' request only, it loads and binds data and configures the panels and the teacher list. The
    ''' Manage Links script is registered on every request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sConnection As String
        sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        Try
            Conn.ConnectionString = sConnection
        Catch ex As Exception
        End Try

        ' Without a Level value the counter is hidden; otherwise it receives the ID query value,
        ' which must then be numeric.
        If Request("Level") Is Nothing Then
            Counter1.Visible = False
        Else
            Counter1.PageID = CType(Request("ID"), Integer)
        End If

        Try
            ' A missing Level makes ToString throw NullReferenceException, which the empty Catch
            ' absorbs, so the calendar check is simply skipped. A missing row has the same effect,
            ' because ExecuteScalar returns Nothing and ToString then throws.
            If CType(Request("Level").ToString(), Integer) = 2 Then
                Dim lcmd As New SqlClient.SqlCommand
                With lcmd
                    .CommandText = "Select PageType from as_Pages where ID=" & CType(Request("ID"), Integer)
                    .CommandType = CommandType.Text
                    .Connection = Me.Conn
                    If Conn.State = ConnectionState.Closed Then Conn.Open()
                    Dim lstr As String
                    lstr = .ExecuteScalar.ToString.Trim
                    If lstr = "Calendar" Then
                        ' Redirect with True ends the request by raising ThreadAbortException. The
                        ' Catch below catches it, but the runtime raises it again at the end of
                        ' the Catch, so the redirect still takes effect.
                        Response.Redirect("ViewCalender.aspx?Level=1&View=Calendar&ID=" & Request("ID").ToString(), True)
                        Exit Sub
                    End If
                End With
            End If

        Catch exc As Exception
        End Try


        AddRelContact1.PageID = Me.Request("ID")
        AddRelLinks1.PageID = Me.Request("ID")

        ' The client confirm returns false on Cancel, which stops the link's postback so the
        ' picture is not removed.
        lnkRightPicRemove.Attributes.Add("onclick", "return confirm('Are you sure ?');")
        lnkTopPicRemove.Attributes.Add("onclick", "return confirm('Are you sure ?');")

        ' Data is loaded only on the first request; postbacks rely on view state until a handler
        ' calls GetContactData and GetData.
        If Not Page.IsPostBack Then
            GetContactData()
            GetData()

            ' For Level 0 or missing, panel visibility and the teacher list are left as they are.
            If CType(Request("Level"), Integer) <> 0 Then

                TopPanel.Visible = True
                RightPanel.Visible = True
                pnlPageBodyLeft.Visible = True
                pnlPageHeading.Visible = True

                pnlContacts.Visible = True
                pnlLinks.Visible = True

                lblPageHeading.Visible = True
                EWE.Visible = True
                ' Requires GetPageInfo to have returned a row for this ID; an empty table makes
                ' Rows(0) throw.
                EWE.HTMLValue = DsViewPage1.GetPageInfo.Rows(0)("Body")
                lnkViewCalendar.Visible = False
                lnkClassAssignments.Visible = False

                Dim s As String
                s = Trim(DsViewPage1.GetPageInfo.Rows(0)("PageType"))
                ' Only a page whose trimmed PageType is exactly Class gets the class links and the
                ' teacher drop-down.
                If s = "Class" Then
                    lnkClassAssignments.CommandArgument = DsViewPage1.GetPageInfo.Rows(0)("ID")
                    lnkViewCalendar.Visible = True
                    lnkClassAssignments.Visible = True

                    ' The placeholder sits at index 0 ahead of all teacher items, which is why
                    ' DDL_Teachers_SelectedIndexChanged treats index 0 as no teacher.
                    DDL_Teachers.Items.Insert(0, "Select Class Teacher")

                    Dim lcmd As New SqlClient.SqlCommand
                    With lcmd
                        .CommandType = CommandType.StoredProcedure
                        .Connection = Me.Conn

                        If Conn.State = ConnectionState.Closed Then Conn.Open()


                        .CommandText = "GetClassTeacher"
                        .Parameters.Add("@ClassPageID", SqlDbType.Int)
                        .Parameters("@ClassPageID").Value = CType(DsViewPage1.GetPageInfo.Rows(0)("ID"), Integer)

                        Dim lTeacher As String = ""
                        ' When no teacher is assigned, ExecuteScalar returns Nothing, which the
                        ' IsNothing check below allows for.
                        lTeacher = .ExecuteScalar
                        ' The parameters are cleared so that GetTeacherFullNames, run on the same
                        ' command object, receives no @ClassPageID.
                        .Parameters.Clear()

                        .CommandText = "GetTeacherFullNames"
                        Dim cntr As Integer = 1
                        Dim lrdr As SqlClient.SqlDataReader
                        lrdr = .ExecuteReader()
                        ' Each teacher becomes an item showing FullName with LoginName as its
                        ' value. The item whose trimmed login equals the assigned teacher is
                        ' preselected.
                        While lrdr.Read()
                            Dim listitem As New System.Web.UI.WebControls.ListItem
                            listitem.Text = lrdr("FullName")
                            listitem.Value = lrdr("LoginName")
                            DDL_Teachers.Items.Add(listitem)
                            If Not IsNothing(lTeacher) Then
                                If lTeacher.Trim() = listitem.Value.Trim() Then
                                    listitem.Selected = True
                                End If
                            End If
                            cntr = cntr + 1
                        End While
                        lrdr.Close()
                    End With
                    DDL_Teachers.Visible = True
                Else
                    DDL_Teachers.Visible = False
                End If
            End If

        End If

        Dim strScript As String = "<script language='javascript' src='OpenWindow.js'></script>"
        Page.RegisterClientScriptBlock("OWScript", strScript)
        ' Registering under one key makes the script include appear once. The hyperlink's click
        ' returns whatever OpenWindow returns for the current page ID, so a false result cancels
        ' normal navigation.
        hlnkManageLinks.Attributes.Add("onclick", "return OpenWindow(" & lblPageID.Text & ");")
    End Sub

    ''' <summary>
    ''' Saves or clears the teacher of the current Class page when the drop-down changes, then
    ''' reloads and rebinds the page.
    ''' </summary>
    Private Sub DDL_Teachers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDL_Teachers.SelectedIndexChanged
        Dim lurrCmd As New SqlClient.SqlCommand
        Dim lPageID As Integer

        ' Any real teacher (index above 0) is written with SetClassTeacher, keyed by the page ID
        ' in lblPageID and the selected login.
        If DDL_Teachers.SelectedIndex > 0 Then

            With lurrCmd
                .CommandText = "SetClassTeacher"
                .CommandType = CommandType.StoredProcedure
                .Connection = Me.Conn
                .Parameters.Add("@ClassPageID", SqlDbType.Int, 4)
                .Parameters("@ClassPageID").Value = CType(lblPageID.Text, Integer)

                .Parameters.Add("@TeacherLoginID", SqlDbType.VarChar, 100)
                .Parameters("@TeacherLoginID").Value = DDL_Teachers.SelectedItem.Value

                If Conn.State = ConnectionState.Closed Then Conn.Open()
                .ExecuteNonQuery()
            End With
        Else
            ' Choosing the placeholder looks up the current teacher with GetClassTeacher, then
            ' deletes that teacher's row for this class from as_Teachers_Classes.
            lPageID = CType(lblPageID.Text, Integer)
            With lurrCmd
                .CommandType = CommandType.StoredProcedure
                .Connection = Me.Conn

                If Conn.State = ConnectionState.Closed Then Conn.Open()

                .CommandText = "GetClassTeacher"
                .Parameters.Add("@ClassPageID", SqlDbType.Int)
                .Parameters("@ClassPageID").Value = lPageID
                Dim lTeacher As String = ""
                Try
                    lTeacher = .ExecuteScalar()
                    .Dispose()
                    lurrCmd = New SqlClient.SqlCommand
                    .CommandType = CommandType.Text
                    .Connection = Me.Conn

                    If Conn.State = ConnectionState.Closed Then Conn.Open()
                    .CommandText = "Delete from as_Teachers_Classes where TeacherLoginName=@TeacherLoginName and ClassPageID=" & lPageID
                    ' Prefixing "" turns a Nothing teacher into an empty string, so the parameter
                    ' always has a value. Any exception in the lookup or delete leaves this branch
                    ' without a message, and the reload below still runs.
                    .Parameters.Add("@TeacherLoginName", "" & lTeacher)
                    .ExecuteNonQuery()
                Catch ex As Exception

                End Try
            End With
        End If

        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' When the command is ParentPageName, sends the user to MgrContent.aspx for the page ID
    ''' carried in the command argument; other commands are ignored.
    ''' </summary>
    Private Sub dlSubPages_ItemCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs)
        If e.CommandName = "ParentPageName" Then
            Response.Redirect("MgrContent.aspx?ID=" & CType(e.CommandArgument, Integer))
        End If
    End Sub

    ''' <summary>
    ''' Highlights the entry for the current page by giving its LinkButton the nav1linkon class.
    ''' </summary>
    Private Sub dlSubPages_ItemCreated(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs)
        Dim lItem As System.Data.DataRowView
        lItem = e.Item.DataItem
        ' DataItem is Nothing when items are rebuilt from view state rather than bound.
        ' Highlighting therefore happens only during a data bind and only when child links were
        ' loaded. The item's control at index 1 must be a LinkButton.
        If Not lItem Is Nothing And DsChildPageLinks1.Tables(0).Rows.Count > 0 Then

            If CType(lItem("id"), Integer) = CType(Request("id"), Integer) Then
                Dim td As LinkButton
                td = CType(e.Item.Controls(1), LinkButton)

                With td
                    .CssClass = "nav1linkon"
                End With

            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a nested navigation menu inside DataGrid2. For each bound row it works out the
    ''' current page's ancestor Parent, plus the intermediate ancestors at deeper levels. Only the
    ''' row whose first column equals Parent gets a grey link and a generated table of sub-pages.
    ''' That table is expanded down the branch that leads to the current page. Any exception is
    ''' written into the response as text.
    ''' </summary>
    Private Sub DataGrid2_ItemCreated(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid2.ItemCreated
        Try
            Dim lcmd As New SqlClient.SqlDataAdapter
            Dim ldr As DataRowView
            Dim dsgCDP As New DataSet
            ' With Level 0 or missing, nothing is built and hlnkManageLinks keeps its visibility.
            If CType(Request("Level"), Integer) >= 1 Then
                Me.hlnkManageLinks.Visible = False

                ' Header, footer and separator items have ItemIndex -1 and are skipped.
                If Not (e.Item.ItemIndex = -1) Then
                    Dim lLink As HyperLink
                    ldr = e.Item.DataItem
                    'Get Parent ID

                    Dim Parent As Integer = lblPageID.Text
                    Dim LevelTwoID As Integer = 0
                    Dim LevelThreeID As Integer = 0

                    ' Parent starts as the value in lblPageID, which is the answer at Level 1;
                    ' Level 2 replaces it with the page's parent.
                    If CType(Request("Level"), Integer) = 2 Then
                        lcmd.SelectCommand = New SqlClient.SqlCommand
                        lcmd.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer)
                        lcmd.SelectCommand.CommandType = CommandType.Text
                        lcmd.SelectCommand.Connection = Me.Conn
                        lcmd.Fill(dsgCDP)
                        Parent = dsgCDP.Tables(0).Rows(0)("parentid")
                        dsgCDP.Clear()
                    End If

                    ' Level 3 records the parent as LevelTwoID and the grandparent as Parent. For
                    ' ID 50 with parent 40 and grandparent 30, LevelTwoID is 40 and Parent is 30.
                    If CType(Request("Level"), Integer) = 3 Then
                        lcmd.SelectCommand = New SqlClient.SqlCommand
                        lcmd.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer)
                        lcmd.SelectCommand.CommandType = CommandType.Text
                        lcmd.SelectCommand.Connection = Me.Conn
                        lcmd.Fill(dsgCDP)
                        Parent = dsgCDP.Tables(0).Rows(0)("parentid")
                        LevelTwoID = Parent
                        dsgCDP.Clear()

                        lcmd.SelectCommand = New SqlClient.SqlCommand
                        lcmd.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & Parent
                        lcmd.SelectCommand.CommandType = CommandType.Text
                        lcmd.SelectCommand.Connection = Me.Conn
                        lcmd.Fill(dsgCDP)
                        Parent = dsgCDP.Tables(0).Rows(0)("parentid")

                    End If

                    ' Level 4 climbs three steps: the parent goes into LevelTwoID, the grandparent
                    ' into LevelThreeID and the great-grandparent into Parent. For ID 50 over 40,
                    ' 30 and 20, the values are 40, 30 and 20.
                    If CType(Request("Level"), Integer) = 4 Then
                        lcmd.SelectCommand = New SqlClient.SqlCommand
                        lcmd.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & CType(Request("ID"), Integer)
                        lcmd.SelectCommand.CommandType = CommandType.Text
                        lcmd.SelectCommand.Connection = Me.Conn
                        lcmd.Fill(dsgCDP)
                        Parent = dsgCDP.Tables(0).Rows(0)("parentid")
                        LevelTwoID = Parent
                        dsgCDP.Clear()

                        lcmd.SelectCommand = New SqlClient.SqlCommand
                        lcmd.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & Parent
                        lcmd.SelectCommand.CommandType = CommandType.Text
                        lcmd.SelectCommand.Connection = Me.Conn
                        lcmd.Fill(dsgCDP)
                        Parent = dsgCDP.Tables(0).Rows(0)("parentid")
                        LevelThreeID = Parent
                        dsgCDP.Clear()

                        lcmd.SelectCommand = New SqlClient.SqlCommand
                        lcmd.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & Parent
                        lcmd.SelectCommand.CommandType = CommandType.Text
                        lcmd.SelectCommand.Connection = Me.Conn
                        lcmd.Fill(dsgCDP)
                        Parent = dsgCDP.Tables(0).Rows(0)("parentid")
                        dsgCDP.Clear()

                    End If

                    'Check for the link which relates to the Page
                    If Not ldr Is Nothing Then
                        ' ldr is Nothing when the grid is rebuilt from view state, so the submenu
                        ' exists only after a data bind. The first cell's first control must be a
                        ' HyperLink.
                        If Parent = CType(ldr(0), Integer) Then
                            Dim PID As Integer = ldr(0)
                            Dim tr As TableRow
                            tr = e.Item
                            lLink = CType(tr.Cells(0).Controls(0), System.Web.UI.WebControls.HyperLink)
                            lLink.ForeColor = Color.Gray

                            lcmd.SelectCommand = New SqlClient.SqlCommand
                            lcmd.SelectCommand.CommandText = "Select * from as_Pages where ParentID=" & PID
                            lcmd.SelectCommand.CommandType = CommandType.Text
                            lcmd.SelectCommand.Connection = Me.Conn
                            ' The children of the Parent row become the menu's first level, held
                            ' in the level2 table; with none, nothing more is added.
                            lcmd.Fill(dsgCDP, "level2")

                            If dsgCDP.Tables("level2").Rows.Count > 0 Then

                                Dim tc As TableCell
                                tc = e.Item.Controls(0)
                                Dim plh As New PlaceHolder
                                ' The submenu is a right-aligned HTML table assembled as literal
                                ' text and added to the row's first cell through a PlaceHolder.
                                plh.Controls.Add(New LiteralControl("<Table border='0' align='right' width='130'>"))

                                Dim lcss As String
                                Dim ltxt As String
                                lcss = "nav3linkoff"
                                ltxt = ""
                                Dim kt As Object
                                ' Each child row gets a Level=2 link, followed by its own
                                ' sub-table when one was built in ltxt. The link is styled
                                ' nav3linkon when the row lies on the branch to the current page
                                ' and nav3linkoff otherwise.
                                For kt = 0 To dsgCDP.Tables("level2").Rows.Count - 1
                                    ' At Level 4 every row first turns nav3linkon. The ElseIf
                                    ' further down turns it back off unless the row is
                                    ' LevelThreeID, so only the branch row stays highlighted.
                                    If CType(Request("Level"), Integer) = 4 And Request("ID") = Request("id") Then
                                        lcss = "nav3linkon"
                                        ' For the branch row, its children are listed as Level=3
                                        ' links. Under the child equal to LevelTwoID, the current
                                        ' page's siblings are listed as Level=4 links, with the
                                        ' current page styled nav4linkon. With ID 50 over 40, 30
                                        ' and 20, the branch row is 30, the child is 40 and the
                                        ' siblings are the children of 40.
                                        If LevelThreeID = dsgCDP.Tables("level2").Rows(kt)("id") Then 'Code added to show sub menu item which is selected
                                            ltxt = "<table width='100%' border='0' cellpadding='0' cellspacing='0'>"
                                            lcmd.SelectCommand = New SqlClient.SqlCommand
                                            lcmd.SelectCommand.CommandText = ("Select * from as_Pages where ParentID = " & dsgCDP.Tables("level2").Rows(kt)("ID"))
                                            lcmd.SelectCommand.CommandType = CommandType.Text
                                            lcmd.SelectCommand.Connection = Me.Conn
                                            lcmd.Fill(dsgCDP, "level3")
                                            Dim lk3 As Object
                                            For lk3 = 0 To dsgCDP.Tables("level3").Rows.Count - 1
                                                ltxt = ltxt & "<tr><td><font size=1>&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=3&ID=" & CType(dsgCDP.Tables("level3").Rows(lk3)("ID"), Integer) & "' class='nav4linkoff'>" & CType(dsgCDP.Tables("level3").Rows(lk3)("PageName"), String) & "</a></td></tr>"
                                                If CType(Request("level"), Double) = 4 And LevelTwoID = dsgCDP.Tables("level3").Rows(lk3)("ID") Then
                                                    lcmd.SelectCommand = New SqlClient.SqlCommand
                                                    lcmd.SelectCommand.CommandText = ("Select * from as_Pages where ParentID = (select parentid from as_pages where id = " & CType(Request("ID"), Integer) & ")")
                                                    lcmd.SelectCommand.CommandType = CommandType.Text
                                                    lcmd.SelectCommand.Connection = Me.Conn
                                                    lcmd.Fill(dsgCDP, "level4")
                                                    Dim lk4 As Object
                                                    For lk4 = 0 To dsgCDP.Tables("level4").Rows.Count - 1
                                                        Dim [Class] As String
                                                        [Class] = "nav4linkoff"
                                                        If CType(Request("Level"), Integer) = 4 AndAlso CType(Request("id"), Integer) = CType(dsgCDP.Tables("level4").Rows(lk4)("ID"), Integer) Then
                                                            [Class] = "nav4linkon"
                                                        End If
                                                        ltxt = ltxt & "<tr><td><font size=1>&nbsp;&nbsp;&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=4&ID=" & dsgCDP.Tables("level4").Rows(lk4)("ID") & "' class='" & [Class] & "'>" & dsgCDP.Tables("level4").Rows(lk4)("PageName") & "</a></td></tr>"
                                                    Next

                                                End If
                                            Next

                                            ltxt = ltxt & "</table>"

                                        End If
                                    Else
                                        lcss = "nav3linkoff"
                                    End If
                                    ' At Level 3 the row equal to LevelTwoID is the branch. Its
                                    ' children are listed as Level=3 links, with the current page
                                    ' styled nav4linkon.
                                    If CType(Request("Level"), Integer) = 3 And LevelTwoID = CType(dsgCDP.Tables("level2").Rows(kt)("id"), Integer) Then
                                        lcss = "nav3linkon"
                                        ltxt = "<table width='100%' border='0' cellpadding='0' cellspacing='0'>"

                                        lcmd.SelectCommand = New SqlClient.SqlCommand
                                        lcmd.SelectCommand.CommandText = ("Select * from as_Pages where ParentID = " & dsgCDP.Tables("level2").Rows(kt)("ID"))
                                        lcmd.SelectCommand.CommandType = CommandType.Text
                                        lcmd.SelectCommand.Connection = Me.Conn
                                        lcmd.Fill(dsgCDP, "level3")
                                        Dim lk3 As Object
                                        For lk3 = 0 To dsgCDP.Tables("level3").Rows.Count - 1
                                            Dim [Class] As String
                                            [Class] = "nav4linkoff"
                                            If CType(Request("Level"), Integer) = 3 AndAlso CType(Request("ID"), Integer) = CType(dsgCDP.Tables("level3").Rows(lk3)("ID"), Integer) Then
                                                [Class] = "nav4linkon"
                                            End If

                                            ltxt = ltxt & "<tr><td><font size=1>&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=3&ID=" & CType(dsgCDP.Tables("level3").Rows(lk3)("ID"), Integer) & "' class='" & [Class] & "'>" & CType(dsgCDP.Tables("level3").Rows(lk3)("PageName"), String) & "</a></td></tr>"
                                            ' Under the current page, its own children are listed
                                            ' as Level=4 links, followed by a Manage Links entry
                                            ' that opens the window for the current page.
                                            If CType(Request("level"), Double) = 3 And Request("id") = dsgCDP.Tables("level3").Rows(lk3)("ID") Then
                                                lcmd.SelectCommand = New SqlClient.SqlCommand
                                                lcmd.SelectCommand.CommandText = ("Select * from as_Pages where ParentID=" & CType(dsgCDP.Tables("level3").Rows(lk3)("ID"), Integer))
                                                lcmd.SelectCommand.CommandType = CommandType.Text
                                                lcmd.SelectCommand.Connection = Me.Conn
                                                lcmd.Fill(dsgCDP, "level4")
                                                Dim lk4 As Object
                                                For lk4 = 0 To dsgCDP.Tables("level4").Rows.Count - 1
                                                    ltxt = ltxt & "<tr><td><font size=1>&nbsp;&nbsp;&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=4&ID=" & dsgCDP.Tables("level4").Rows(lk4)("ID") & "' class='nav4linkoff'>" & dsgCDP.Tables("level4").Rows(lk4)("PageName") & "</a></td></tr>"
                                                Next
                                                ltxt = ltxt & "<tr><td><img src='images/spacer.gif' width=10 height=1><a href='#' class='nav1linkhigh' onClick='return OpenWindow(" & CType(dsgCDP.Tables("level3").Rows(lk3)("ID"), Integer) & ");'>Manage Links</a></td></tr>"
                                            End If

                                        Next

                                        ltxt = ltxt & "</table>"
                                    ElseIf Not (CType(Request("Level"), Integer) = 4 And LevelThreeID = CType(dsgCDP.Tables("level2").Rows(kt)("id"), Integer)) Then
                                        lcss = "nav3linkoff"
                                    End If
                                    ' At Level 2 the row equal to the current page is highlighted.
                                    ' Its children, read into level21, are listed as Level=3
                                    ' links, ending with a Manage Links entry for that page.
                                    If CType(Request("Level"), Integer) = 2 And CType(Request("ID"), Integer) = CType(dsgCDP.Tables("level2").Rows(kt)("ID"), Integer) Then
                                        lcss = "nav3linkon"

                                        lcmd.SelectCommand = New SqlClient.SqlCommand
                                        lcmd.SelectCommand.CommandText = ("Select * from as_Pages where ParentID=" & dsgCDP.Tables("level2").Rows(kt)("ID"))
                                        lcmd.SelectCommand.CommandType = CommandType.Text
                                        lcmd.SelectCommand.Connection = Me.Conn
                                        lcmd.Fill(dsgCDP, "level21")

                                        ltxt = "<table width='100%' border='0'>"

                                        Dim sl21 As Object
                                        For sl21 = 0 To dsgCDP.Tables("level21").Rows.Count - 1
                                            ltxt = ltxt & "<tr><td><font size=1>&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=3&ID=" & CType(dsgCDP.Tables("level21").Rows(sl21)("ID"), Integer) & "' class='nav4linkoff'>" & CType(dsgCDP.Tables("level21").Rows(sl21)("PageName"), String) & "</a></td></tr>"
                                        Next
                                        ltxt = ltxt & "<tr><td><img src='images/spacer.gif' width=10 height=1><a href='#' class='nav1linkhigh' onClick='return OpenWindow(" & CType(dsgCDP.Tables("level2").Rows(kt)("ID"), Integer) & ");'>Manage Links</a></td></tr>"
                                        ltxt = ltxt & "</table>"
                                    ElseIf CType(Request("Level"), Integer) = 2 Then
                                        lcss = "nav3linkoff"
                                    End If


                                    Dim ltr As String
                                    ' ltr is the row's own link. The sub-table built above is
                                    ' attached under it only when it has content beyond an empty
                                    ' table tag pair. ltxt is then emptied so it is not attached
                                    ' to later rows.
                                    ltr = "<TR><TD><a href='MgrContent.aspx?Level=2&ID=" & CType(dsgCDP.Tables("level2").Rows(kt)("ID"), Integer) & "' class='" & lcss & "'>" & CType(dsgCDP.Tables("level2").Rows(kt)("PageName"), String) & "</a></TD></TR>"
                                    If ltxt.Trim.Length > 0 And ltxt.Trim <> "<table width='100%' border='0'></table>" Then
                                        ltr = ltr & "<tr><td>" & ltxt & "</td></tr>"
                                        ltxt = ""
                                    End If

                                    ltr = ltr & ""
                                    plh.Controls.Add(New LiteralControl(ltr))

                                Next

                                dsgCDP.Clear()

                                ' At Level 1 the Manage Links entry for the current page is added
                                ' after all child rows.
                                If CType(Request("Level"), Integer) = 1 Then
                                    plh.Controls.Add(New LiteralControl("<tr><td><a href='#' class='nav1linkhigh' onClick='return OpenWindow(" & lblPageID.Text & ");'>Manage Links</a></td></tr>"))
                                End If
                                plh.Controls.Add(New LiteralControl("</Table>"))
                                tc.Controls.Add(plh)
                                Me.hlnkManageLinks.Visible = False
                            End If
                        End If

                    End If
                End If
            End If


        Catch ex As Exception
            ' Errors from any lookup or cast here, such as a missing parent row, are printed as
            ' text into the page instead of stopping it.
            Response.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the page's name, editor body and heading, then reloads the page. If the page is 268 or
    ''' lies anywhere under it, page 222 is then rebuilt from page 268 by Copydata.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' A page ID of 0 skips the save, but the reload and the copy check below still run.
        If CType(lblPageID.Text, Integer) <> 0 Then
            Dim lcmd As New SqlClient.SqlCommand
            With lcmd
                ' Each value is trimmed and passed as a parameter, including the HTML body.
                .CommandText = "Update as_Pages set PageName=@PageName,Body=@BodyHTML,BodyHeading=@BodyHeading where(ID=@PageID) "

                .Parameters.Add("@PageName", Trim(txtPageName.Text))
                .Parameters.Add("@BodyHTML", Trim(EWE.HTMLValue))
                .Parameters.Add("@BodyHeading", Trim(txtPageHeading.Text))
                .Parameters.Add("@PageID", CType(lblPageID.Text, Integer))
                .CommandType = CommandType.Text
                .Connection = Me.Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sConnection As String
                    sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sConnection
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                .ExecuteNonQuery()
            End With
        End If
        GetContactData()
        GetData()
        Dim retID As Integer

        ' CheckForValidUpdate returns 1 for page 268 itself or any descendant of it, and 0
        ' otherwise.
        retID = CheckForValidUpdate(CType(lblPageID.Text, Integer), 268)
        If (retID = 1) Then
            Copydata()
        End If
    End Sub

    ''' <summary>
    ''' Replaces what lies under page 222 with a copy of page 268, and the order matters. First
    ''' 222's existing descendants are deleted, then 268's content fields are written onto 222, and
    ''' only then are 268's descendants inserted under 222 with new IDs. Deleting after inserting
    ''' would remove the fresh copies.
    ''' </summary>
    Private Sub Copydata()
        Dim pageno As Integer
        Dim pageno_source As Integer
        pageno = 222

        DeleteChildPage(pageno)

        pageno_source = 268
        CopyPageLevelContents(pageno, pageno_source)

        InsertChildPagesData(268, 0, 222)

    End Sub

    ''' <summary>
    ''' Deletes every descendant of pageno, deepest first, but leaves pageno itself. For 222 with
    ''' children A and B, where A has child A1, it deletes A1, then A, then B.
    ''' </summary>
    Private Sub DeleteChildPage(ByVal pageno As Integer)
        Dim rescheckinCmd As New SqlClient.SqlCommand
        Dim rescheckinda As New SqlClient.SqlDataAdapter
        Dim reschildcheckinCmd As New SqlClient.SqlCommand
        Dim rescheckinds As New DataSet
        rescheckinCmd.CommandText = "select ID from as_pages where ParentID = " & pageno
        rescheckinCmd.CommandType = CommandType.Text
        rescheckinCmd.Connection = Me.Conn
        Dim childparent As String
        If Conn.State = ConnectionState.Closed Then
            Dim sConnection As String
            sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Try
                Conn.ConnectionString = sConnection
            Catch ex As Exception
            End Try
            Conn.Open()
        End If
        childparent = rescheckinCmd.ExecuteScalar

        rescheckinda = New SqlClient.SqlDataAdapter(rescheckinCmd)
        ' All child IDs are read into a DataSet before any delete, so removing rows does not
        ' disturb the loop.
        rescheckinda.Fill(rescheckinds)
        If rescheckinds.Tables(0).Rows.Count > 0 Then
            Dim childcheckin As Integer
            For childcheckin = 0 To rescheckinds.Tables(0).Rows.Count - 1
                pageno = Convert.ToInt32(rescheckinds.Tables(0).Rows(childcheckin)("ID").ToString())
                ' Recursing before the delete removes a child's own descendants before the child
                ' row itself.
                DeleteChildPage(pageno)
                pageno = Convert.ToInt32(rescheckinds.Tables(0).Rows(childcheckin)("ID").ToString())
                reschildcheckinCmd.CommandText = "delete from as_pages where ID =" & pageno
                reschildcheckinCmd.CommandType = CommandType.Text
                reschildcheckinCmd.Connection = Me.Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sConnection As String
                    sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sConnection
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                reschildcheckinCmd.ExecuteNonQuery()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Searches depth-first below checkIn for a page whose ID is checkfor, returning 1 when found
    ''' and 0 otherwise. Take checkfor 300 and checkIn 268, where 268 has children 270 and 275 and
    ''' 270 has child 300. The recursion into 270 returns 1, and 275 is never searched.
    ''' </summary>
    Private Function CheckForValidUpdate(ByVal checkfor As Integer, ByVal checkIn As Integer) As Integer
        Dim rescheckinCmd As New SqlClient.SqlCommand
        Dim reschildcheckinCmd As New SqlClient.SqlCommand
        Dim rescheckinda As New SqlClient.SqlDataAdapter
        Dim rescheckinds As New DataSet
        Dim id As Integer
        Dim res As Integer = 0
        ' A page counts as inside its own subtree.
        If checkfor = checkIn Then
            res = 1
            Return res
        End If
        rescheckinCmd.CommandText = "select ID from as_pages where ParentID = " & checkIn
        rescheckinCmd.CommandType = CommandType.Text
        rescheckinCmd.Connection = Me.Conn
        Dim childparent As String
        If Conn.State = ConnectionState.Closed Then
            Dim sConnection As String
            sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Try
                Conn.ConnectionString = sConnection
            Catch ex As Exception
            End Try
            Conn.Open()
        End If
        childparent = rescheckinCmd.ExecuteScalar

        rescheckinda = New SqlClient.SqlDataAdapter(rescheckinCmd)
        rescheckinda.Fill(rescheckinds)
        If rescheckinds.Tables(0).Rows.Count > 0 Then
            Dim childcheckin As Integer
            For childcheckin = 0 To rescheckinds.Tables(0).Rows.Count - 1
                id = Convert.ToInt32(rescheckinds.Tables(0).Rows(childcheckin)("ID").ToString())
                If id = checkfor Then
                    res = 1
                    Return res
                Else
                    ' Once res is 1, the remaining children are not searched and the loop ends
                    ' returning 1.
                    If res = 0 Then
                        res = CheckForValidUpdate(checkfor, id)
                    End If
                End If
            Next
        End If
        Return res
    End Function

    ''' <summary>
    ''' Copies the content fields of page pageno_source onto the existing row pageno_des with an
    ''' UPDATE, writing CanDelete as 1. PageName is read and passed as a parameter, but the
    ''' statement does not set it, so the destination keeps its name. Nothing is updated when the
    ''' source row is missing.
    ''' </summary>
    Private Sub CopyPageLevelContents(ByVal pageno_des As Integer, ByVal pageno_source As Integer)
        Dim rescheckinCmd As New SqlClient.SqlCommand
        Dim childcheckinCmd As New SqlClient.SqlCommand
        Dim rescheckinda As New SqlClient.SqlDataAdapter
        Dim rescheckinds As New DataSet
        Dim PageName, Body, BodyHeading, TopPicture, RightPlcture, RightPicDesc, Pagetype As String
        Dim pid As Integer
        Dim Candelete As Integer
        rescheckinCmd.CommandText = "select * from as_pages where ID = " & pageno_source
        rescheckinCmd.CommandType = CommandType.Text
        rescheckinCmd.Connection = Me.Conn
        PageName = ""
        Body = ""
        BodyHeading = ""
        TopPicture = ""
        RightPlcture = ""
        RightPicDesc = ""
        Pagetype = ""

        If Conn.State = ConnectionState.Closed Then
            Dim sConnection As String
            sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Try
                Conn.ConnectionString = sConnection
            Catch ex As Exception
            End Try
            Conn.Open()
        End If

        rescheckinda = New SqlClient.SqlDataAdapter(rescheckinCmd)
        rescheckinda.Fill(rescheckinds)
        If rescheckinds.Tables(0).Rows.Count > 0 Then
            ' Each field is read in its own Try, so a null column, whose DBNull cannot be assigned
            ' to a String, leaves that field as the empty string set above without affecting the
            ' others.
            Try
                PageName = rescheckinds.Tables(0).Rows(0)("PageName")
            Catch
            End Try
            Try
                Body = rescheckinds.Tables(0).Rows(0)("Body")
            Catch
            End Try
            Try
                BodyHeading = rescheckinds.Tables(0).Rows(0)("BodyHeading")
            Catch
            End Try
            Try
                TopPicture = rescheckinds.Tables(0).Rows(0)("TopPicture")
            Catch
            End Try
            Try
                RightPlcture = rescheckinds.Tables(0).Rows(0)("RightPicture")
            Catch
            End Try
            Try
                pid = pageno_des
            Catch
            End Try
            Try
                RightPicDesc = rescheckinds.Tables(0).Rows(0)("RightPicDesc")
            Catch
            End Try
            Try
                Pagetype = rescheckinds.Tables(0).Rows(0)("PageType")
            Catch
            End Try
            Try
                Candelete = 1
            Catch
            End Try
            Dim strInsCmd As String
            strInsCmd = "update as_pages SET "
            strInsCmd &= "Body	 = @Body"
            strInsCmd &= ",BodyHeading 	 = @BodyHeading"
            strInsCmd &= ",TopPicture	 = @TopPicture"
            strInsCmd &= ",RightPicture	 = @RightPicture"
            strInsCmd &= ",RightPicDesc	 = @RightPicDesc"
            strInsCmd &= ",PageType	 = @PageType"
            strInsCmd &= ",CanDelete = " & Candelete

            ' The destination ID and the CanDelete value are built into the statement as text,
            ' while the content values go in as parameters added by AddPageParameters.
            strInsCmd = strInsCmd & " WHERE " & "( ID = " & pageno_des & ")"


            childcheckinCmd.CommandText = strInsCmd
            childcheckinCmd.CommandType = CommandType.Text
            childcheckinCmd.Connection = Me.Conn
            AddPageParameters(childcheckinCmd, PageName, Body, BodyHeading, TopPicture, RightPlcture, RightPicDesc, Pagetype)

            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            childcheckinCmd.ExecuteNonQuery()

        End If
    End Sub

    Private Sub InsertChildPagesData(ByVal childpageno As Integer, ByVal parentpageno As Integer, ByVal Newparentpageno As Integer)
        Dim checkParentCmd, InsCmd, childcheckinCmd As New SqlClient.SqlCommand
        Dim childcheckinda As New SqlClient.SqlDataAdapter
        Dim checkParentds, childcheckinds As New DataSet
        Dim PageName, Body, BodyHeading, TopPicture, RightPlcture, RightPicDesc, Pagetype As String
        Dim pid As Integer
        Dim NewPageid As Integer
        Dim Candelete As Integer

        checkParentCmd.CommandText = "select ID from as_pages where ParentID = " & childpageno
        checkParentCmd.CommandType = CommandType.Text
        checkParentCmd.Connection = Me.Conn
        If Conn.State = ConnectionState.Closed Then
            Dim sConnection As String
            sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Try
                Conn.ConnectionString = sConnection
            Catch ex As Exception
            End Try
            Conn.Open()
        End If

        childcheckinda = New SqlClient.SqlDataAdapter(checkParentCmd)
        childcheckinda.Fill(checkParentds)


        If checkParentds.Tables(0).Rows.Count > 0 Then
            Dim childcheckin As Integer
            For childcheckin = 0 To checkParentds.Tables(0).Rows.Count - 1

                childcheckinCmd.CommandText = "select * from as_pages where ID = " & Convert.ToInt32(checkParentds.Tables(0).Rows(childcheckin)("ID").ToString())
                childcheckinCmd.CommandType = CommandType.Text
                childcheckinCmd.Connection = Me.Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sConnection As String
                    sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sConnection
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                childcheckinda = New SqlClient.SqlDataAdapter(childcheckinCmd)
                ' childcheckinds is shared across iterations and Fill appends to it, so the row
                ' for the current child ends up at index childcheckin. This is why
                ' Rows(childcheckin) is read instead of Rows(0), and it relies on each lookup
                ' returning exactly one row.
                childcheckinda.Fill(childcheckinds)

                Try
                    PageName = childcheckinds.Tables(0).Rows(childcheckin)("PageName")
                    PageName = Trim(PageName)
                Catch
                End Try
                Try
                    Body = childcheckinds.Tables(0).Rows(childcheckin)("Body")
                    Body = Trim(Body)
                Catch
                End Try
                Try
                    BodyHeading = childcheckinds.Tables(0).Rows(childcheckin)("BodyHeading")
                    BodyHeading = Trim(BodyHeading)
                Catch
                End Try
                ' A null picture, description or page type becomes an empty string through the
                ' Catch.
                Try
                    TopPicture = childcheckinds.Tables(0).Rows(childcheckin)("TopPicture")
                Catch
                    TopPicture = ""
                End Try
                Try
                    RightPlcture = childcheckinds.Tables(0).Rows(childcheckin)("RightPicture")
                Catch
                    RightPlcture = ""
                End Try
                Try
                    pid = Newparentpageno
                Catch
                End Try
                Try
                    RightPicDesc = childcheckinds.Tables(0).Rows(childcheckin)("RightPicDesc")
                Catch
                    RightPicDesc = ""
                End Try
                Try
                    Pagetype = childcheckinds.Tables(0).Rows(childcheckin)("PageType")
                Catch
                    Pagetype = ""
                End Try
                Try
                    Candelete = 1
                Catch
                End Try
                Dim strInsCmd As String
                strInsCmd = "insert into as_pages ( PageName,Body,BodyHeading,TopPicture,RightPicture,"
                strInsCmd &= "ParentID,RightPicDesc,PageType,CanDelete)values(@PageName,@Body,@BodyHeading,@TopPicture"
                ' The new ParentID and the CanDelete value of 1 are built into the text; the
                ' remaining values are parameters.
                strInsCmd &= ",@RightPicture," & pid & ",@RightPicDesc,@PageType," & Candelete & ")"
                ' The trailing SELECT makes ExecuteScalar return the identity generated by the
                ' insert.
                strInsCmd &= "; Select @@identity;"
                InsCmd.CommandText = strInsCmd
                InsCmd.CommandType = CommandType.Text
                InsCmd.Connection = Me.Conn
                AddPageParameters(InsCmd, PageName, Body, BodyHeading, TopPicture, RightPlcture, RightPicDesc, Pagetype)

                If Conn.State = ConnectionState.Closed Then
                    Dim sConnection As String
                    sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sConnection
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                NewPageid = Convert.ToInt32(InsCmd.ExecuteScalar())


                InsertChildPagesData(Convert.ToInt32(childcheckinds.Tables(0).Rows(childcheckin)("ID").ToString()), childpageno, NewPageid)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Replaces cmd's parameters with the seven page fields, named to match the placeholders used
    ''' in CopyPageLevelContents and InsertChildPagesData. Prefixing "" turns a Nothing argument
    ''' into an empty string, so every parameter has a value.
    ''' </summary>
    Private Sub AddPageParameters(ByVal cmd As SqlClient.SqlCommand, ByVal PageName As String, ByVal Body As String, ByVal BodyHeading As String, ByVal TopPicture As String, ByVal RightPicture As String, ByVal RightPicDesc As String, ByVal PageType As String)
        With cmd.Parameters
            .Clear()
            .Add("@PageName", "" & PageName)
            .Add("@Body", "" & Body)
            .Add("@BodyHeading", "" & BodyHeading)
            .Add("@TopPicture", "" & TopPicture)
            .Add("@RightPicture", "" & RightPicture)
            .Add("@RightPicDesc", "" & RightPicDesc)
            .Add("@PageType", "" & PageType)
        End With
    End Sub

    ''' <summary>
    ''' Trims the string and turns apostrophes into backticks: a lone quote becomes one backtick and
    ''' a doubled quote becomes two. For "it's" the result is "it`s"; for "a''b" it is "a``b".
    ''' </summary>
    Function ReplaceQuotes(ByVal chkStr As String) As String
        chkStr = Trim(chkStr)
        Dim lctr As Integer = InStr(chkStr, "'")
        Do Until lctr = 0
            Dim lval As String
            lval = Mid(chkStr, lctr + 1)
            lval = Left(lval, 1)

            ' lval is the character right after the found quote. Mid past the end gives an empty
            ' string, so a quote at the very end is treated as single.
            If lval = "'" Then
                chkStr = Mid(chkStr, 1, lctr - 1) + "``" + Mid(chkStr, lctr + 2)
            Else
                chkStr = Mid(chkStr, 1, lctr - 1) + "`" + Mid(chkStr, lctr + 1)
            End If
            ' The search resumes two characters past the replaced quote, which in the doubled case
            ' is just past the two backticks. The loop ends when InStr returns 0.
            lctr = InStr(lctr + 2, chkStr, "'")
        Loop
        ReplaceQuotes = chkStr
    End Function

    Private Sub DG_RelatedContacts_ItemCreated(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_RelatedContacts.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            Exit Sub
        End If
        ' Item, alternating and edit rows get a confirm on the delete button, which must be the
        ' first control in column 3. Cancel in the dialog stops the postback.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.EditItem Then
            Dim lb As LinkButton = CType(CType(e.Item, TableRow).Cells(3).Controls(0), LinkButton)
            lb.Attributes.Add("onClick", "return confirm('Are you you sure to delete this contact?');")
        End If
    End Sub

    ''' <summary>
    ''' Leaves edit mode and shows the delete column again. The reload rebinds the grid, which the
    ''' new EditItemIndex needs in order to take effect.
    ''' </summary>
    Private Sub DG_RelatedContacts_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedContacts.CancelCommand
        With DG_RelatedContacts
            .Columns(3).Visible = True
            .EditItemIndex = -1

        End With

        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Puts the clicked row into edit mode and hides the delete column while editing, then rebinds
    ''' through GetData.
    ''' </summary>
    Private Sub DG_RelatedContacts_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedContacts.EditCommand
        With DG_RelatedContacts
            .Columns(3).Visible = False
            .EditItemIndex = e.Item.ItemIndex
        End With

        GetContactData()
        GetData()
    End Sub

    Private Sub DG_RelatedContacts_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedContacts.DeleteCommand
        With daRelatedContacts.DeleteCommand
            ' The contact ID comes from DataKeys at the row's index, and the delete procedure runs
            ' directly on Conn rather than through the adapter's Update.
            .Parameters("@ContactID").Value = CType(DG_RelatedContacts.DataKeys(e.Item.ItemIndex), Integer)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            .ExecuteNonQuery()
        End With


        With DG_RelatedContacts
            .Columns(3).Visible = True
            .EditItemIndex = -1
        End With

        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Saves a contact's edited heading and text, read as trimmed strings from the first controls
    ''' of cells 0 and 1 and keyed by the row's data key. It then leaves edit mode and rebinds.
    ''' </summary>
    Private Sub DG_RelatedContacts_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedContacts.UpdateCommand
        Dim txtHeading As TextBox
        Dim txtInfo As TextBox

        txtHeading = CType(CType(e.Item, TableRow).Cells(0).Controls(0), TextBox)
        txtInfo = CType(CType(e.Item, TableRow).Cells(1).Controls(0), TextBox)

        With daRelatedContacts.UpdateCommand
            .Parameters("@ContactID").Value = CType(DG_RelatedContacts.DataKeys(e.Item.ItemIndex), Integer)
            .Parameters("@Heading").Value = Trim(txtHeading.Text)
            .Parameters("@InfoText").Value = Trim(txtInfo.Text)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            .ExecuteNonQuery()
        End With
        With DG_RelatedContacts
            .Columns(3).Visible = True
            .EditItemIndex = -1
        End With

        GetContactData()
        GetData()
    End Sub

    Private Sub DG_RelatedLinks_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_RelatedLinks.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Saves an edited link. The name comes from the first control of cell 0 and the URL from a
    ''' control named TextBox1 in cell 1; the link picture is always written as an empty string.
    ''' </summary>
    Private Sub DG_RelatedLinks_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedLinks.UpdateCommand
        Dim txtHeading As TextBox
        Dim txtUrl As TextBox
        txtHeading = CType(CType(e.Item, TableRow).Cells(0).Controls(0), TextBox)
        txtUrl = CType(CType(e.Item, TableRow).Cells(1).FindControl("TextBox1"), TextBox)
        With daContactLinks.UpdateCommand
            .Parameters("@LinkName").Value = Trim(txtHeading.Text)
            .Parameters("@LinkURL").Value = Trim(txtUrl.Text)
            .Parameters("@LinkPic").Value = ""
            .Parameters("@Original_ID").Value = CType(DG_RelatedLinks.DataKeys(e.Item.ItemIndex), Integer)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            .ExecuteNonQuery()
        End With

        With DG_RelatedLinks
            .Columns(3).Visible = True
            .EditItemIndex = -1
        End With

        GetContactData()
        GetData()
    End Sub

    Private Sub DG_RelatedLinks_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedLinks.CancelCommand
        With DG_RelatedLinks
            .Columns(3).Visible = True
            .EditItemIndex = -1

        End With

        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Deletes the link whose ID is in DataKeys at the row index, leaves edit mode and rebinds.
    ''' </summary>
    Private Sub DG_RelatedLinks_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedLinks.DeleteCommand
        With daContactLinks.DeleteCommand
            .Parameters("@Original_ID").Value = CType(DG_RelatedLinks.DataKeys(e.Item.ItemIndex), Integer)
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            .ExecuteNonQuery()
        End With


        With DG_RelatedLinks
            .EditItemIndex = -1
        End With

        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Applies the same edit-mode switch as for contacts to the link grid: column 3 is hidden and
    ''' the clicked row becomes the edit row.
    ''' </summary>
    Private Sub DG_RelatedLinks_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedLinks.EditCommand
        With DG_RelatedLinks
            .Columns(3).Visible = False
            .EditItemIndex = e.Item.ItemIndex
        End With

        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Adds a delete confirmation to the first control of column 3 on item, alternating and edit
    ''' rows, as for the contact grid.
    ''' </summary>
    Private Sub DG_RelatedLinks_ItemCreated(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_RelatedLinks.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            Exit Sub
        End If
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.EditItem Then
            Dim lb As LinkButton = CType(CType(e.Item, TableRow).Cells(3).Controls(0), LinkButton)
            lb.Attributes.Add("onClick", "return confirm('Are you you sure to delete this link?');")
        End If
    End Sub

    ''' <summary>
    ''' Uploads a new top picture for the current page, stores its path in TopPicture and rebinds.
    ''' With no file chosen it returns at once without rebinding.
    ''' </summary>
    Private Sub btnTopPicUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTopPicUpdate.Click
        Dim lurrCmd As New SqlClient.SqlCommand
        Dim lPic As Web.HttpPostedFile

        lPic = TopPicture.PostedFile

        If lPic.FileName = "" Then Exit Sub

        Dim lftype As String
        lftype = Trim(lPic.ContentType.ToLower())
        ' Both the file extension and the browser-reported content type must name an image format.
        ' A file failing either check is not saved, but the page is still rebound.
        If IsImageExtension(lPic.FileName) AndAlso (lftype = "image/gif" OrElse lftype = "image/pjpg" OrElse lftype = "image/jpeg" OrElse lftype = "image/pjpeg" OrElse _
        lftype = "image/jpg" OrElse lftype = "image/png" OrElse lftype = "image/x-png" OrElse lftype = "image/bmp") Then

            Dim flName As String

            Try
                flName = System.IO.Path.GetExtension(lPic.FileName)
                ' The file name is fixed per page, so each upload with the same extension replaces
                ' the previous one. For page 42 and photo.JPG the path is
                ' \contents\images\42top.JPG under the folder above this page, and the database
                ' stores .\contents\images\42top.JPG.
                flName = "\contents\images\" & Trim(lblPageID.Text) & "top" & flName
                lPic.SaveAs(Server.MapPath("..") & flName)
                With lurrCmd
                    .CommandText = "Update as_Pages Set TopPicture=@TopPicture where ID=" & CType(Trim(lblPageID.Text), Integer)
                    ' The stored value starts with a dot and a backslash, which imgTop_PreRender
                    ' strips and replaces with ..\ when rendering.
                    .Parameters.Add("@TopPicture", "." & flName)
                    .CommandType = CommandType.Text
                    .Connection = Me.Conn

                    If Conn.State = ConnectionState.Closed Then
                        Dim sConnection As String
                        sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                        Try
                            Conn.ConnectionString = sConnection
                        Catch ex As Exception
                        End Try
                        Conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With

            Catch ex As Exception
                ' A save or database error is written as text into the response, and the reload
                ' below still runs.
                Response.Write(ex.ToString)

            End Try
        Else

        End If
        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Updates the right-hand picture and its description. With no file chosen, only the
    ''' description is saved and the handler returns without rebinding. With a valid image, it saves
    ''' the file as the page ID plus right plus the extension, and stores both the path and the
    ''' description.
    ''' </summary>
    Private Sub btnRightPicUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRightPicUpdate.Click
        Dim lurrCmd As New SqlClient.SqlCommand
        Dim lPic As Web.HttpPostedFile

        lPic = RightPicture.PostedFile

        If lPic.FileName = "" Then
            With lurrCmd
                ' The description goes into the SQL text with every apostrophe doubled, so it
                ' stays inside the quoted literal.
                .CommandText = "Update as_Pages Set  RightPicDesc='" & Replace(Trim(txtImageDesc.Text), "'", "''") & "' where ID=" & CType(Trim(lblPageID.Text), Integer)
                .CommandType = CommandType.Text
                .Connection = Me.Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sConnection As String
                    sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sConnection
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                .ExecuteNonQuery()
            End With
            Exit Sub
        End If

        Dim lftype As String
        lftype = Trim(lPic.ContentType.ToLower())
        If IsImageExtension(lPic.FileName) AndAlso (lftype = "image/gif" OrElse lftype = "image/pjpg" OrElse lftype = "image/jpeg" OrElse lftype = "image/pjpeg" OrElse _
        lftype = "image/bmp" OrElse lftype = "image/jpg" OrElse lftype = "image/png" OrElse lftype = "image/x-png") Then

            Dim flName As String

            Try
                flName = System.IO.Path.GetExtension(lPic.FileName)
                ' Uses the same naming rule as the top picture: page 42 and side.png give
                ' \contents\images\42right.png, stored as .\contents\images\42right.png.
                flName = "\contents\images\" & Trim(lblPageID.Text) & "right" & flName
                lPic.SaveAs(Server.MapPath("..") & flName)
                With lurrCmd
                    .CommandText = "Update as_Pages Set  RightPicDesc='" & Replace(Trim(txtImageDesc.Text), "'", "''") & "' , RightPicture=@RightPicture where ID=" & CType(Trim(lblPageID.Text), Integer)
                    .Parameters.Add("@RightPicture", "." & flName)
                    .CommandType = CommandType.Text
                    .Connection = Me.Conn
                    If Conn.State = ConnectionState.Closed Then
                        Dim sConnection As String
                        sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                        Try
                            Conn.ConnectionString = sConnection
                        Catch ex As Exception
                        End Try
                        Conn.Open()
                    End If
                    .ExecuteNonQuery()
                End With

            Catch ex As Exception
                Response.Write(ex.ToString)

            End Try
        Else

        End If
        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Accepts gif, jpg, jpeg, jpe, png and bmp extensions in any letter case. A name that
    ''' GetExtension cannot parse returns False.
    ''' </summary>
    Private Function IsImageExtension(ByVal fileName As String) As Boolean
        Dim ext As String
        Try
            ext = System.IO.Path.GetExtension(fileName).ToLower()
        Catch ex As Exception
            Return False
        End Try
        Select Case ext
            Case ".gif", ".jpg", ".jpeg", ".jpe", ".png", ".bmp"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Turns the stored path into one relative to this page's folder. For
    ''' .\contents\images\42top.jpg, Substring(2) drops the leading .\ and ..\ is prepended, giving
    ''' ..\contents\images\42top.jpg. An empty URL shows noimage.jpg instead, and a non-empty value
    ''' must have at least two characters.
    ''' </summary>
    Private Sub imgTop_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgTop.PreRender
        Dim Ii As System.Web.UI.WebControls.Image = CType(sender, System.Web.UI.WebControls.Image)
        If Ii.ImageUrl.Length > 0 Then
            Ii.ImageUrl = Ii.ImageUrl.Substring(2)
            Ii.ImageUrl = "..\" & Ii.ImageUrl
        Else
            Ii.ImageUrl = "..\contents\images\noimage.jpg"
        End If
    End Sub

    ''' <summary>
    ''' Applies the same path rewrite as imgTop_PreRender to the right-hand image.
    ''' </summary>
    Private Sub imgRight_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgRight.PreRender
        Dim Ii As System.Web.UI.WebControls.Image = CType(sender, System.Web.UI.WebControls.Image)
        If Ii.ImageUrl.Length > 0 Then
            Ii.ImageUrl = Ii.ImageUrl.Substring(2)
            Ii.ImageUrl = "..\" & Ii.ImageUrl
        Else
            Ii.ImageUrl = "..\contents\images\noimage.jpg"
        End If
    End Sub

    ''' <summary>
    ''' Raised by the add-contact control after it adds a contact; the page rebinds so the new row
    ''' appears in the grid.
    ''' </summary>
    Private Sub AddRelContact1_ContactAdded() Handles AddRelContact1.ContactAdded
        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Raised by the add-link control; the page rebinds so the link grid shows the new entry.
    ''' </summary>
    Private Sub AddRelLinks1_LinkAdded() Handles AddRelLinks1.LinkAdded
        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Clears the page's TopPicture column after the client confirm. The column is emptied and the
    ''' page rebound only when a picture is recorded, and the image file itself is left on disk.
    ''' </summary>
    Private Sub lnkTopPicRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTopPicRemove.Click
        Dim lurrCmd As New SqlClient.SqlCommand
        Dim lPicture As String

        With lurrCmd
            .CommandText = "Select TopPicture from as_Pages where ID=" & CType(Trim(lblPageID.Text), Integer)
            .CommandType = CommandType.Text
            .Connection = Me.Conn
            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            ' Convert.ToString turns a missing row or a null column into an empty string, so the
            ' length test below covers both cases.
            lPicture = Convert.ToString(.ExecuteScalar)

            If lPicture.Length > 0 Then
                Try
                    lPicture = lPicture.Substring(1)
                Catch ex As Exception

                End Try
                .CommandText = "Update as_Pages Set TopPicture='' where ID=" & CType(Trim(lblPageID.Text), Integer)
                .CommandType = CommandType.Text
                .Connection = Me.Conn

                If Conn.State = ConnectionState.Closed Then
                    Dim sConnection As String
                    sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sConnection
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                .ExecuteNonQuery()

                GetContactData()
                GetData()

            End If

        End With
    End Sub

    ''' <summary>
    ''' Clears both RightPicture and RightPicDesc, under the same conditions as the top-picture
    ''' removal.
    ''' </summary>
    Private Sub lnkRightPicRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRightPicRemove.Click
        Dim lurrCmd As New SqlClient.SqlCommand
        Dim lPicture As String

        With lurrCmd
            .CommandText = "Select RightPicture from as_Pages where ID=" & CType(Trim(lblPageID.Text), Integer)
            .CommandType = CommandType.Text
            .Connection = Me.Conn

            If Conn.State = ConnectionState.Closed Then
                Dim sConnection As String
                sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sConnection
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            lPicture = Convert.ToString(.ExecuteScalar)

            If lPicture.Length > 0 Then
                Try
                    lPicture = lPicture.Substring(1)
                Catch ex As Exception

                End Try
                .CommandText = "Update as_Pages Set RightPicDesc='' , RightPicture='' where ID=" & CType(Trim(lblPageID.Text), Integer)
                .CommandType = CommandType.Text
                .Connection = Me.Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sConnection As String
                    sConnection = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sConnection
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                .ExecuteNonQuery()

                GetContactData()
                GetData()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Disposing closes the connection that the handlers left open; a connection that is already
    ''' closed is left alone.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If Conn.State = ConnectionState.Open Then
            Conn.Dispose()
        End If
    End Sub
End Class
