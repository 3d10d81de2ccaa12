Imports System.Configuration
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Drawing

''' <summary>
''' Code-behind for the page that shows and edits one row of as_Pages, chosen by the ID query value,
''' with the Level query value telling how deep that row sits in the ParentID tree. Page_Load and
''' every grid, button and user-control handler end by calling GetContactData and then GetData,
''' which refill the typed datasets and call Page.DataBind, so every bound control is redrawn from
''' fresh data. All handlers share the single Conn field, reopening it when it is closed and closing
''' it before they return.
''' </summary>
Public Class ViewChildPageContacts
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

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
        Me.cmdVCP_Select = New System.Data.SqlClient.SqlCommand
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
        Me.Conn.ConnectionString = "data source=localhost;initial catalog=galraren;persist security info=False;user " & _
        "id=sa;workstation id=devhost.example;packet size=4096"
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
        Me.cmdCL_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LinkName", System.Data.SqlDbType.NVarChar, 255, "LinkName"))
        Me.cmdCL_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LinkURL", System.Data.SqlDbType.NVarChar, 255, "LinkURL"))
        Me.cmdCL_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LinkPic", System.Data.SqlDbType.NVarChar, 255, "LinkPic"))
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
        Me.daViewChildPages.SelectCommand = Me.cmdVCP_Select
        Me.daViewChildPages.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetChildPages", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")})})
        '
        'cmdVCP_Select
        '
        Me.cmdVCP_Select.CommandText = "[GetChildPages]"
        Me.cmdVCP_Select.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdVCP_Select.Connection = Me.Conn
        Me.cmdVCP_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdVCP_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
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
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Heading", System.Data.SqlDbType.NVarChar, 255, "Heading"))
        Me.SqlInsertCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@InfoText", System.Data.SqlDbType.NVarChar, 255, "InfoText"))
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
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Heading", System.Data.SqlDbType.NVarChar, 255, "Heading"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@InfoText", System.Data.SqlDbType.NVarChar, 255, "InfoText"))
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

    ''' <summary>
    ''' Runs before Load. It builds the adapters, commands and typed datasets, all bound to Conn,
    ''' then replaces the connection string with the sConnection app setting so that every later
    ''' command and Fill uses the configured database. If that assignment throws, the exception is
    ''' discarded and the string set during component setup stays in place.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        Try
            Conn.ConnectionString = sconn
        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Fills the navigation and content datasets for the current page, then binds the whole page.
    ''' Each ParentID lookup is a scalar query on Conn, and the Level value decides how many lookups
    ''' run before DsViewChildPages1 and DsChildPageLinks1 are filled. For Level N from 1 to 4,
    ''' DsViewChildPages1 gets the children of the ancestor N steps up and DsChildPageLinks1 gets
    ''' the children of the ancestor N+1 steps up. DsContactLinks1 and DsViewPage1 always use the
    ''' current ID.
    ''' </summary>
    Private Sub GetData()
        ' A missing Level converts from Nothing to 0 and lands in the final Else branch. A
        ' non-numeric value makes CInt throw, and nothing here catches it.
        If CInt(Request("Level")) = 4 Then
            ' The ID passes through CInt before it is joined into the SQL text, so a non-numeric
            ' ID throws before any database call.
            Dim cmdGP As New SqlCommand("Select ParentID from as_Pages where ID=" & CInt(Request("ID")), Conn)
            Dim ParentID As Integer
            ' Event handlers close Conn before they return, so it is often closed at this point.
            ' The connection string is reassigned from the sConnection setting while the
            ' connection is closed, the only state in which it can be changed, and then the
            ' connection is opened. Every later lookup repeats this check.
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            ' ExecuteScalar returns an Object that is converted implicitly to Integer. If no row
            ' has that ID, the result is Nothing, which becomes 0, and the next lookup then
            ' queries ID=0.
            ParentID = cmdGP.ExecuteScalar
            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar

            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar


            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar

            ' Worked case for Level 4: page 80 has ancestors 70, 60, 50, 40 and 30. After four
            ' lookups ParentID is 40, so DsViewChildPages1 holds the children of 40. One more
            ' lookup gives 30 for DsChildPageLinks1.
            Me.daViewChildPages.SelectCommand.Parameters("@PageID").Value = ParentID
            Me.daViewChildPages.Fill(Me.DsViewChildPages1)

            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar

            Me.daChildPageLinks.SelectCommand.Parameters("@PageID").Value = ParentID
            Me.daChildPageLinks.Fill(Me.DsChildPageLinks1)

            ' The contact links and the page's own row are both keyed by the requested ID, not by
            ' any ancestor.
            Me.daContactLinks.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daContactLinks.Fill(Me.DsContactLinks1)

            Me.daViewPage.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daViewPage.Fill(Me.DsViewPage1)

        ElseIf CInt(Request("Level")) = 3 Then

            ' Level 3 does three lookups before filling DsViewChildPages1 and a fourth for
            ' DsChildPageLinks1. For example, page 60 with ancestors 50, 40, 30 and 20 yields the
            ' children of 30 and the children of 20.
            Dim cmdGP As New SqlCommand("Select ParentID from as_Pages where ID=" & CInt(Request("ID")), Conn)
            Dim ParentID As Integer
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar
            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar

            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar

            Me.daViewChildPages.SelectCommand.Parameters("@PageID").Value = ParentID
            Me.daViewChildPages.Fill(Me.DsViewChildPages1)

            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar

            Me.daChildPageLinks.SelectCommand.Parameters("@PageID").Value = ParentID
            Me.daChildPageLinks.Fill(Me.DsChildPageLinks1)

            Me.daContactLinks.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daContactLinks.Fill(Me.DsContactLinks1)

            Me.daViewPage.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daViewPage.Fill(Me.DsViewPage1)

        ElseIf CInt(Request("Level")) = 2 Then

            ' Level 2 worked case: page 50 has ancestors 40, 30 and 20. DsViewChildPages1 is
            ' filled from the children of 30 and DsChildPageLinks1 from the children of 20.
            Dim cmdGP As New SqlCommand("Select ParentID from as_Pages where ID=" & CInt(Request("ID")), Conn)
            Dim ParentID As Integer
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar


            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar


            Me.daViewChildPages.SelectCommand.Parameters("@PageID").Value = ParentID
            Me.daViewChildPages.Fill(Me.DsViewChildPages1)

            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar

            Me.daChildPageLinks.SelectCommand.Parameters("@PageID").Value = ParentID
            Me.daChildPageLinks.Fill(Me.DsChildPageLinks1)

            Me.daContactLinks.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daContactLinks.Fill(Me.DsContactLinks1)

            Me.daViewPage.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daViewPage.Fill(Me.DsViewPage1)

        ElseIf CInt(Request("Level")) = 1 Then

            ' Level 1 does a single lookup before filling DsViewChildPages1, so that dataset lists
            ' the current page's siblings (the children of its parent). DsChildPageLinks1 lists
            ' the parent's siblings.
            Dim cmdGP As New SqlCommand("Select ParentID from as_Pages where ID=" & CInt(Request("ID")), Conn)
            Dim ParentID As Integer
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar

            Me.daViewChildPages.SelectCommand.Parameters("@PageID").Value = ParentID
            Me.daViewChildPages.Fill(Me.DsViewChildPages1)

            cmdGP = New SqlCommand("Select ParentID from as_Pages where ID=" & ParentID, Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            ParentID = cmdGP.ExecuteScalar


            Me.daChildPageLinks.SelectCommand.Parameters("@PageID").Value = ParentID
            Me.daChildPageLinks.Fill(Me.DsChildPageLinks1)

            Me.daContactLinks.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daContactLinks.Fill(Me.DsContactLinks1)

            Me.daViewPage.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daViewPage.Fill(Me.DsViewPage1)

        Else        '/ Home page 
            ' For Level 0 or a missing Level, DsViewPage1 is filled first. DsChildPageLinks1 then
            ' lists the page's siblings (the children of its parent) and DsViewChildPages1 lists
            ' the page's own children, so no ancestor beyond the parent is looked up.
            Me.daViewPage.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daViewPage.Fill(Me.DsViewPage1)

            Dim parentID As Integer
            Dim cmdGP As New SqlCommand("Select ParentID from as_Pages where ID=" & CInt(Request("ID")), Conn)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            parentID = cmdGP.ExecuteScalar

            Me.daChildPageLinks.SelectCommand.Parameters("@PageID").Value = parentID
            Me.daChildPageLinks.Fill(Me.DsChildPageLinks1)

            Me.daViewChildPages.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daViewChildPages.Fill(Me.DsViewChildPages1)

            Me.daContactLinks.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
            Me.daContactLinks.Fill(Me.DsContactLinks1)

        End If

        ' This must stay after every Fill. Page.DataBind evaluates all binding expressions on the
        ' page and its child controls, including the grid fed by DsGetRelatedContacts1, so a
        ' dataset filled later would not appear until the next bind.
        Me.Page.DataBind()

    End Sub

    ''' <summary>
    ''' Fills DsGetRelatedContacts1 from the GetRelContacts procedure for the requested ID. It binds
    ''' nothing itself; callers run it before GetData so that GetData's Page.DataBind includes the
    ''' contacts.
    ''' </summary>
    Private Sub GetContactData()
        Me.daRelatedContacts.SelectCommand.Parameters("@PageID").Value = CInt(Request("ID"))
        Me.daRelatedContacts.Fill(Me.DsGetRelatedContacts1)
    End Sub

    ''' <summary>
    ''' Rejects requests with no LoginType in session, sets up the counter and child controls, and
    ''' sends Calendar pages to their own view. On the first request it loads the data, shows the
    ''' edit panels and fills the teacher list for Class pages. On postbacks it loads no data; the
    ''' handler for the event does that.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        ' Response.Redirect with its default end-response behaviour ends the request by raising a
        ' ThreadAbortException, so nothing below runs for a request without a login type.
        If Session("LoginType") Is Nothing Then
            Session.Abandon()
            System.Web.Security.FormsAuthentication.SignOut()
            Response.Redirect("default.aspx")
        End If

        Try
            Conn.ConnectionString = sconn
        Catch ex As Exception
        End Try


        'SET PAGE COUNTER


        'Put user code to initialize the page here
        If Request("Level") Is Nothing Then
            Counter1.Visible = False
        Else
            Counter1.PageID = CInt(Request("ID"))
        End If

        ' The lookup is wrapped so that a missing Level (ToString on Nothing) or a page with no
        ' row (ToString on a Nothing scalar) is skipped silently. The Calendar redirect still ends
        ' the request, because a ThreadAbortException is raised again at the end of any Catch that
        ' handles it.
        Try
            If CInt(Request("Level").ToString) >= 1 Then
                Dim cmdGPT As New SqlCommand
                With cmdGPT
                    .CommandText = "Select PageType from as_Pages where ID=" & CInt(Request("ID").ToString)
                    .CommandType = CommandType.Text
                    .Connection = Conn
                    If (Conn.State = ConnectionState.Closed) Then Conn.Open()
                    Dim PageType As String = (.ExecuteScalar).ToString.Trim
                    ' The trimmed PageType is compared case-sensitively, so only the exact value
                    ' Calendar triggers the redirect. The redirect always passes Level=1, whatever
                    ' the current level is.
                    If PageType = "Calendar" Then
                        Response.Redirect("ViewCalender.aspx?Level=1&View=Calendar&ID=" & Request("ID").ToString, True)
                        Exit Sub
                    End If
                End With
            End If
        Catch ex As Exception

        End Try

        ' Set on every request, postbacks included, so the user controls know which page to attach
        ' new contacts and links to before their own events fire.
        Me.AddRelContact1.PageID = CInt(Request("ID"))
        Me.AddRelLinks1.PageID = CInt(Request("ID"))

        ' The onclick confirm returns false when the user cancels, which stops the postback, so
        ' the removal handler never runs.
        Me.lnkRightPicRemove.Attributes.Add("onclick", "return confirm('Are you sure ?');")
        Me.lnkTopPicRemove.Attributes.Add("onclick", "return confirm('Are you sure ?');")
        ' Data is loaded here only on the first request. GetContactData must run before GetData,
        ' because GetData ends with the Page.DataBind that also binds the contacts grid.
        If Not Page.IsPostBack Then
            GetContactData()
            GetData()
            ' Level 0 pages, including those with no Level value, skip this block, so the panels
            ' keep whatever visibility the markup gives them.
            If CInt(Request("Level")) <> 0 Then
                Me.TopPanel.Visible = True
                Me.RightPanel.Visible = True
                Me.pnlPageBodyLeft.Visible = True
                Me.pnlPageHeading.Visible = True
                Me.pnlContacts.Visible = True
                Me.pnlLinks.Visible = True
                Me.lblPageHeading.Visible = True
                Me.EWE1.Visible = True
                ' Rows(0) assumes GetPageInfo returned a row for this ID; an unknown ID makes this
                ' indexing throw.
                Me.EWE1.HTMLValue = DsViewPage1.GetPageInfo.Rows(0)("Body")
                Me.lnkViewCalendar.Visible = False
                Me.lnkClassAssignments.Visible = False

                ' Trim removes padding so the comparison with Class works. Any other page type
                ' hides the teacher dropdown and leaves both class links hidden.
                Dim pageType As String = Trim(DsViewPage1.GetPageInfo.Rows(0)("PageType"))
                If pageType = "Class" Then
                    Me.lnkClassAssignments.CommandArgument = DsViewPage1.GetPageInfo.Rows(0)("ID")
                    Me.lnkViewCalendar.Visible = True
                    Me.lnkClassAssignments.Visible = True

                    ' The prompt is inserted before the teachers are added, so it always sits at
                    ' index 0. DDL_Teachers_SelectedIndexChanged treats index 0 as "no teacher"
                    ' and removes the assignment.
                    Me.DDL_Teachers.Items.Insert(0, "Select Class Teacher")


                    ' One command object is reused. First GetClassTeacher returns the current
                    ' teacher's login for this class page; then the parameters are cleared and
                    ' GetTeacherFullNames streams every teacher as FullName and LoginName.
                    Dim SqlCmdTeachers As New SqlCommand
                    Dim TeacherListItem As ListItem
                    With SqlCmdTeachers
                        .CommandType = CommandType.StoredProcedure
                        .Connection = Conn
                        If Conn.State = ConnectionState.Closed Then Conn.Open()
                        .CommandText = "GetClassTeacher"
                        .Parameters.Add("@ClassPageID", SqlDbType.Int)
                        .Parameters("@ClassPageID").Value = CInt(DsViewPage1.GetPageInfo.Rows(0)("ID"))
                        Dim ClassTeacher As String = ""
                        ClassTeacher = .ExecuteScalar

                        .Parameters.Clear()

                        .CommandText = "GetTeacherFullNames"
                        Dim k As Integer = 1
                        Dim reader As SqlDataReader
                        reader = .ExecuteReader
                        While reader.Read()
                            TeacherListItem = New ListItem()
                            TeacherListItem.Text = reader("FullName")
                            TeacherListItem.Value = reader("LoginName")
                            DDL_Teachers.Items.Add(TeacherListItem)
                            ' The list item whose value matches the stored teacher login, with
                            ' both sides trimmed, is preselected. When the class has no teacher,
                            ' ClassTeacher is Nothing, no item is selected and the prompt stays
                            ' shown.
                            If Not IsNothing(ClassTeacher) AndAlso ClassTeacher.Trim = TeacherListItem.Value.Trim Then
                                TeacherListItem.Selected = True
                            End If
                            k = k + 1

                        End While
                        ' The reader must be closed before Conn runs another command, because one
                        ' connection can have only one open reader at a time unless multiple
                        ' active result sets are enabled.
                        reader.Close()
                    End With
                    Me.DDL_Teachers.Visible = True
                Else
                    Me.DDL_Teachers.Visible = False
                End If

            End If
        End If
        Session("Links") = "Botom"


        Session("Links") = "Bottom"

        ' Registering under the key OWScript means the script tag is emitted once per page even if
        ' this code runs again. The Manage Links link then calls OpenWindow with lblPageID's text
        ' as its argument.
        Dim sclientscript As String = "<script language='javascript' src='OpenWindow.js'></script>"
        Me.Page.RegisterClientScriptBlock("OWScript", sclientscript)
        Me.hlnkManageLinks.Attributes.Add("onclick", "return OpenWindow(" & Me.lblPageID.Text & ");")

        If Not Session("LoginType") Is Nothing Then
            ' Sessions whose login type is ptoadmin never see the sub-page list. The comparison is
            ' exact and case-sensitive.
            If Session("LoginType") = "ptoadmin" Then
                Me.dlSubPages.Visible = False
            End If
        Else
            'Abort Session
            Session.Abandon()
            System.Web.Security.FormsAuthentication.SignOut()
            Response.Redirect("default.aspx")
        End If

        ' Load leaves Conn closed; postback handlers that run after Load reopen it when they need
        ' it.
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If

    End Sub

    ''' <summary>
    ''' Saves or removes the teacher assignment for the class page in lblPageID when the dropdown
    ''' changes. A real teacher (index above 0) is written through SetClassTeacher with its login.
    ''' Choosing the prompt at index 0 looks up the current teacher and deletes that row from
    ''' as_Teachers_Classes. In both cases the page is reloaded and rebound afterwards.
    ''' </summary>
    Private Sub DDL_Teachers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDL_Teachers.SelectedIndexChanged
        Dim SqlCmd As New SqlCommand
        If Me.DDL_Teachers.SelectedIndex > 0 Then
            With SqlCmd
                .CommandText = "SetClassTeacher"
                .CommandType = CommandType.StoredProcedure
                .Connection = conn
                .Parameters.Add("@ClassPageID", SqlDbType.Int, 4)
                ' lblPageID must hold an integer here; CInt throws on an empty or non-numeric
                ' label before any database work.
                .Parameters("@ClassPageID").Value = CInt(Me.lblPageID.Text)

                .Parameters.Add("@TeacherLoginID", SqlDbType.NVarChar, 100)
                .Parameters("@TeacherLoginID").Value = Me.DDL_Teachers.SelectedItem.Value
                If Conn.State = ConnectionState.Closed Then Conn.Open()
                .ExecuteNonQuery()
            End With
        Else
            'Delete Teachers_Class relationship
            Dim ClassPageID As Integer = CInt(Me.lblPageID.Text)
            With SqlCmd
                .CommandType = CommandType.StoredProcedure
                .Connection = conn
                If Conn.State = ConnectionState.Closed Then Conn.Open()
                .CommandText = "GetClassTeacher"
                .Parameters.Add("@ClassPageID", SqlDbType.Int)
                .Parameters("@ClassPageID").Value = ClassPageID
                Dim ClassTeacher As String = ""
                ' The lookup and the delete share one Try with an empty Catch. A failed lookup or
                ' delete therefore leaves the assignment as it was, shows no message, and the
                ' reload below still runs.
                Try
                    ClassTeacher = .ExecuteScalar
                    .Dispose()

                    SqlCmd = New SqlCommand
                    .CommandType = CommandType.Text
                    .Connection = conn
                    If Conn.State = ConnectionState.Closed Then Conn.Open()
                    .CommandText = "Delete from as_Teachers_Classes where TeacherLoginName=@TeacherLoginName and ClassPageID=" & ClassPageID
                    ' Appending an empty string turns a Nothing lookup result (no teacher
                    ' assigned) into an empty string, so the parameter always has a value. The
                    ' class ID itself is joined into the SQL text as an integer.
                    .Parameters.AddWithValue("@TeacherLoginName", ClassTeacher & "")
                    .ExecuteNonQuery()

                Catch ex As Exception

                End Try
            End With
        End If

        ' The reload is needed because the dropdown change is a postback, and Page_Load only loads
        ' data on the first request.
        GetContactData()
        GetData()

        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Only the ParentPageName command acts. It sends the browser to MgrContent.aspx with the
    ''' item's command argument as ID, and that argument must be numeric or CInt throws. Other
    ''' commands only close the connection.
    ''' </summary>
    Private Sub dlSubPages_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles dlSubPages.ItemCommand

        If e.CommandName = "ParentPageName" Then
            Response.Redirect("MgrContent.aspx?ID=" & CInt(e.CommandArgument))
        End If
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub
    ''' <summary>
    ''' Marks the sub-page entry for the page being viewed by giving its link the nav1linkon class.
    ''' DataItem is set only while the list is being data-bound, so when items are rebuilt from view
    ''' state on a postback, row is Nothing and no class changes. The link must be the second
    ''' control in the item, since Controls(1) is cast to LinkButton.
    ''' </summary>
    Private Sub dlSubPages_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles dlSubPages.ItemCreated

        Dim row As DataRowView = CType(e.Item.DataItem, DataRowView)

        ' VB's And evaluates both sides, which does no harm here because neither side can throw.
        ' The row count check skips highlighting when DsChildPageLinks1 returned no rows.
        If Not row Is Nothing And DsChildPageLinks1.Tables(0).Rows.Count > 0 Then
            ' Request lookups ignore key case, so id and ID read the same query value.
            If CInt(row("id")) = CInt(Request("id")) Then
                Dim lnk As LinkButton = CType(e.Item.Controls(1), LinkButton)
                With lnk
                    .CssClass = "nav1linkon"
                End With
            End If


        End If
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    Private Sub DataGrid2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataGrid2.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Finds the one row of DataGrid2 whose first column holds the top ancestor of the current
    ''' page, greys its link, and writes a nested HTML table of that ancestor's children, expanded
    ''' down the path to the current page. It walks ParentID upward from lblPageID: 0 steps for
    ''' Level 1, 1 for Level 2, 2 for Level 3 and 3 for Level 4. Along the way it keeps the parent
    ''' in l3 and the grandparent in l2. Levels below 1 do nothing.
    ''' </summary>
    Private Sub DataGrid2_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid2.ItemCreated


        Dim da As New SqlDataAdapter
        Dim ds As New DataSet


        If CInt(Request("Level")) >= 1 Then
            ' The standalone Manage Links link is hidden for every level from 1 up; the table
            ' built here supplies its own Manage Links entries instead.
            Me.hlnkManageLinks.Visible = False

            ' Header and footer items have ItemIndex -1 and are skipped, so the upward walk runs
            ' once per data item.
            If e.Item.ItemIndex <> -1 Then

                Dim row As DataRowView = CType(e.Item.DataItem, DataRowView)
                Dim iParentPageID As Integer = CInt(Me.lblPageID.Text)
                Dim iLevel2Checked, iLevel3Checked As Integer

                '/ First set level o's Parent ID
                Dim l2 As Integer = 0
                Dim l3 As Integer = 0

                If CInt(Request("Level")) = 2 Then
                    da.SelectCommand = New SqlCommand
                    da.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & CInt(Request("ID"))
                    da.SelectCommand.CommandType = CommandType.Text
                    da.SelectCommand.Connection = Conn
                    ' SqlDataAdapter.Fill opens a closed connection itself and closes it again
                    ' afterwards, so these lookups work whatever state Conn is in.
                    da.Fill(ds)

                    iParentPageID = CInt(ds.Tables(0).Rows(0)("parentid"))

                    ' Fill without a table name appends to the same default table, so the dataset
                    ' must be cleared before the next lookup. Otherwise Rows(0) would still hold
                    ' the earlier result.
                    ds.Clear()


                End If

                If CInt(Request("Level")) = 3 Then
                    da.SelectCommand = New SqlCommand
                    da.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & CInt(Request("ID"))
                    da.SelectCommand.CommandType = CommandType.Text
                    da.SelectCommand.Connection = Conn
                    da.Fill(ds)

                    iParentPageID = CInt(ds.Tables(0).Rows(0)("parentid"))
                    ' l3 keeps the current page's direct parent, which decides which second-level
                    ' row is expanded further down.
                    l3 = iParentPageID

                    ds.Clear()


                    da.SelectCommand = New SqlCommand
                    da.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & iParentPageID
                    da.SelectCommand.CommandType = CommandType.Text
                    da.SelectCommand.Connection = Conn
                    da.Fill(ds)

                    iParentPageID = CInt(ds.Tables(0).Rows(0)("parentid"))

                End If


                If CInt(Request("Level")) = 4 Then
                    da.SelectCommand = New SqlCommand
                    da.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & CInt(Request("ID"))
                    da.SelectCommand.CommandType = CommandType.Text
                    da.SelectCommand.Connection = Conn
                    da.Fill(ds)

                    iParentPageID = CInt(ds.Tables(0).Rows(0)("parentid"))
                    l3 = iParentPageID

                    ds.Clear()


                    da.SelectCommand = New SqlCommand
                    da.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & iParentPageID
                    da.SelectCommand.CommandType = CommandType.Text
                    da.SelectCommand.Connection = Conn
                    da.Fill(ds)

                    iParentPageID = CInt(ds.Tables(0).Rows(0)("parentid"))
                    ' Level 4 worked case: page 80 has parent 70, grandparent 60 and
                    ' great-grandparent 50. The walk ends with l3=70, l2=60 and iParentPageID=50,
                    ' so the row for 50 is expanded.
                    l2 = iParentPageID

                    ds.Clear()


                    da.SelectCommand = New SqlCommand
                    da.SelectCommand.CommandText = "Select ParentID from as_Pages where ID=" & iParentPageID
                    da.SelectCommand.CommandType = CommandType.Text
                    da.SelectCommand.Connection = Conn
                    da.Fill(ds)

                    iParentPageID = CInt(ds.Tables(0).Rows(0)("parentid"))

                    ds.Clear()


                End If

                If Not row Is Nothing Then
                    ' row is Nothing when the item is rebuilt from view state on a postback, so
                    ' the menu is built only while DataGrid2 is being bound. The first column of
                    ' the bound row must hold the page ID.
                    If iParentPageID = CInt(row(0)) Then

                        ' The first control of the first cell must be a HyperLink. Greying it
                        ' marks the ancestor whose subtree is opened below.
                        Dim lnk As HyperLink = CType(e.Item.Cells(0).Controls(0), HyperLink)
                        lnk.ForeColor = Color.Gray

                        da.SelectCommand = New SqlCommand
                        da.SelectCommand.CommandText = "Select * from as_Pages where ParentID=" & CInt(row(0))
                        da.SelectCommand.CommandType = CommandType.Text
                        da.SelectCommand.Connection = Conn
                        ' Loads the ancestor's children into a table named level2, and each child
                        ' becomes a row of the nested menu. The level3, level4 and level21 tables
                        ' are filled inside the loop for the branch that leads to the current
                        ' page.
                        da.Fill(ds, "level2")

                        Dim cel As TableCell = CType(e.Item.Controls(0), TableCell)
                        Dim ph As New PlaceHolder
                        ph.Controls.Add(New LiteralControl("<Table border='0' align='right' width='130'>"))
                        Dim i As Integer
                        If ds.Tables("level2").Rows.Count > 0 Then

                            Dim j As Integer
                            Dim strClass As String = "nav3linkoff"
                            Dim strLevel3Contents As String = ""
                            For i = 0 To ds.Tables("level2").Rows.Count - 1
                                ' Both sides read the same query value, because lookups ignore
                                ' case, so for Level 4 this branch is taken for every row. Only
                                ' the row equal to l2, the grandparent, has its children listed.
                                If CInt(Request("Level")) = 4 And Request("ID") = Request("id") Then
                                    strClass = "nav3linkon"
                                    If l2 = ds.Tables("level2").Rows(i)("id") Then
                                        strLevel3Contents = "<table width='100%' border='0' cellpadding='0' cellspacing='0'>"
                                        da.SelectCommand = New SqlCommand
                                        da.SelectCommand.CommandText = "Select * from as_Pages where ParentID = " & ds.Tables("level2").Rows(i)("ID")
                                        da.SelectCommand.CommandType = CommandType.Text
                                        da.SelectCommand.Connection = Conn
                                        da.Fill(ds, "level3")
                                        For j = 0 To ds.Tables("level3").Rows.Count - 1
                                            strLevel3Contents += "<tr><td><font size=1>&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=3&ID=" & CInt(ds.Tables("level3").Rows(j)("ID")) & "' class='nav4linkoff'>" & HttpUtility.HtmlEncode(Convert.ToString(ds.Tables("level3").Rows(j)("PageName"))) & "</a></td></tr>"
                                            ' For Level 4, the child equal to l3 (the current
                                            ' page's parent) is followed by every child of that
                                            ' parent, and the current page among them is given
                                            ' nav4linkon.
                                            If CDbl(Request("level")) = 4 And l3 = ds.Tables("level3").Rows(j)("ID") Then
                                                '/ Show Level 4's contents
                                                da.SelectCommand = New SqlCommand
                                                da.SelectCommand.CommandText = "Select * from as_Pages where ParentID = (select parentid from as_pages where id = " & CInt(Request("ID")) & ")"
                                                da.SelectCommand.CommandType = CommandType.Text
                                                da.SelectCommand.Connection = Conn
                                                da.Fill(ds, "level4")
                                                For k As Integer = 0 To ds.Tables("level4").Rows.Count - 1
                                                    Dim level4class As String = "nav4linkoff"
                                                    If CInt(Request("Level")) = 4 AndAlso CInt(Request("id")) = CInt(ds.Tables("level4").Rows(k)("ID")) Then
                                                        level4class = "nav4linkon"
                                                    End If

                                                    strLevel3Contents += "<tr><td><font size=1>&nbsp;&nbsp;&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=4&ID=" & ds.Tables("level4").Rows(k)("ID") & "' class='" & level4class & "'>" & HttpUtility.HtmlEncode(Convert.ToString(ds.Tables("level4").Rows(k)("PageName"))) & "</a></td></tr>"

                                                Next
                                            End If
                                        Next
                                        strLevel3Contents += "</table>"
                                    End If
                                Else
                                    strClass = "nav3linkoff"
                                End If

                                ' For Level 3, the row equal to l3 (the current page's parent)
                                ' lists its children, with the current page marked nav4linkon.
                                ' Under the current page, its own children and a Manage Links
                                ' entry for it are then added.
                                If CInt(Request("Level")) = 3 And l3 = CInt(ds.Tables("level2").Rows(i)("id")) Then
                                    strClass = "nav3linkon"
                                    strLevel3Contents = "<table width='100%' border='0' cellpadding='0' cellspacing='0'>"
                                    da.SelectCommand = New SqlCommand
                                    da.SelectCommand.CommandText = "Select * from as_Pages where ParentID = " & ds.Tables("level2").Rows(i)("ID")
                                    da.SelectCommand.CommandType = CommandType.Text
                                    da.SelectCommand.Connection = Conn
                                    da.Fill(ds, "level3")
                                    For j = 0 To ds.Tables("level3").Rows.Count - 1
                                        Dim classLevel3 As String = "nav4linkoff"
                                        If CInt(Request("Level")) = 3 AndAlso CInt(Request("ID")) = CInt(ds.Tables("level3").Rows(j)("ID")) Then
                                            classLevel3 = "nav4linkon"

                                        End If
                                        strLevel3Contents += "<tr><td><font size=1>&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=3&ID=" & CInt(ds.Tables("level3").Rows(j)("ID")) & "' class='" & classLevel3 & "'>" & HttpUtility.HtmlEncode(Convert.ToString(ds.Tables("level3").Rows(j)("PageName"))) & "</a></td></tr>"
                                        If CDbl(Request("level")) = 3 And Request("id") = ds.Tables("level3").Rows(j)("ID") Then
                                            '/ Show Level 4's contents
                                            da.SelectCommand = New SqlCommand
                                            da.SelectCommand.CommandText = "Select * from as_Pages where ParentID=" & CInt(ds.Tables("level3").Rows(j)("ID"))
                                            da.SelectCommand.CommandType = CommandType.Text
                                            da.SelectCommand.Connection = Conn
                                            da.Fill(ds, "level4")
                                            For k As Integer = 0 To ds.Tables("level4").Rows.Count - 1
                                                strLevel3Contents += "<tr><td><font size=1>&nbsp;&nbsp;&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=4&ID=" & ds.Tables("level4").Rows(k)("ID") & "' class='nav4linkoff'>" & HttpUtility.HtmlEncode(Convert.ToString(ds.Tables("level4").Rows(k)("PageName"))) & "</a></td></tr>"
                                            Next
                                            strLevel3Contents += "<tr><td><img src='images/spacer.gif' width=10 height=1><a href='#' class='nav1linkhigh' onClick='return OpenWindow(" & CInt(ds.Tables("level3").Rows(j)("ID")) & ");'>Manage Links</a></td></tr>"
                                            '/ End of Show Level 4's contents
                                        End If
                                    Next
                                    strLevel3Contents += "</table>"
                                Else
                                    strClass = "nav3linkoff"
                                End If

                                ' For Level 2, the row for the current page lists its children
                                ' with Level=3 links, plus a Manage Links entry for the current
                                ' page. Each of the three checks ends with an Else that resets
                                ' strClass, so the class written into the row link is the one this
                                ' last check leaves.
                                If CInt(Request("Level")) = 2 And CInt(Request("ID")) = CInt(ds.Tables("level2").Rows(i)("ID")) Then
                                    strClass = "nav3linkon"
                                    da.SelectCommand = New SqlCommand
                                    da.SelectCommand.CommandText = "Select * from as_Pages where ParentID=" & ds.Tables("level2").Rows(i)("ID")
                                    da.SelectCommand.CommandType = CommandType.Text
                                    da.SelectCommand.Connection = Conn
                                    da.Fill(ds, "level21")
                                    strLevel3Contents = "<table width='100%' border='0'>"
                                    Dim p As Integer
                                    For p = 0 To ds.Tables("level21").Rows.Count - 1
                                        strLevel3Contents += "<tr><td><font size=1>&nbsp;&nbsp;</font><a href='MgrContent.aspx?Level=3&ID=" & CInt(ds.Tables("level21").Rows(p)("ID")) & "' class='nav4linkoff'>" & HttpUtility.HtmlEncode(Convert.ToString(ds.Tables("level21").Rows(p)("PageName"))) & "</a></td></tr>"
                                    Next
                                    strLevel3Contents += "<tr><td><img src='images/spacer.gif' width=10 height=1><a href='#' class='nav1linkhigh' onClick='return OpenWindow(" & CInt(ds.Tables("level2").Rows(i)("ID")) & ");'>Manage Links</a></td></tr>"
                                    strLevel3Contents += "</table>"
                                Else
                                    strClass = "nav3linkoff"
                                End If

                                Dim strReturn As String
                                ' Page names are HTML-encoded so characters such as < and & show
                                ' as text in the menu, and IDs go through CInt before they are
                                ' written into the links.
                                strReturn = "<TR><TD><a href='MgrContent.aspx?Level=2&ID=" & CInt(ds.Tables("level2").Rows(i)("ID")) & "' class='" & strClass & "'>" & HttpUtility.HtmlEncode(Convert.ToString(ds.Tables("level2").Rows(i)("PageName"))) & "</a></TD></TR>"

                                '/ Append Level 3's Content
                                If strLevel3Contents.Trim.Length > 0 And strLevel3Contents.Trim <> "<table width='100%' border='0'></table>" Then
                                    strReturn += "<tr><td>" & strLevel3Contents & "</td></tr>"
                                    strLevel3Contents = ""
                                End If
                                strReturn += ""
                                ph.Controls.Add(New LiteralControl(strReturn))

                            Next
                            ' Clears every table in ds, including level3 and level4, once all rows
                            ' are written.
                            ds.Clear()
                        End If

                        ' Level 1 has no nested expansion of its own, so a Manage Links entry for
                        ' the current page is added at the end of the table instead.
                        If CInt(Request("Level")) = 1 Then
                            ph.Controls.Add(New LiteralControl("<tr><td><a href='#' class='nav1linkhigh' onClick='return OpenWindow(" & Me.lblPageID.Text & ");'>Manage Links</a></td></tr>"))
                        End If

                        ph.Controls.Add(New LiteralControl("</Table>"))
                        ' The placeholder goes into the first cell after the greyed link, so the
                        ' nested table renders beneath the ancestor's name.
                        cel.Controls.Add(ph)
                        Me.hlnkManageLinks.Visible = False
                    End If
                End If

            End If
        End If
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Saves the edited name, body HTML and heading for the page in lblPageID, reloads the page,
    ''' then mirrors content between the subtrees under the fixed page IDs 268 and 222. A label
    ''' value of 0 skips the save, but the reload and the mirror checks still run.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        If CInt(Me.lblPageID.Text) <> 0 Then
            Dim SqlCmd As New SqlCommand
            With SqlCmd
                ' All edited values go in as parameters, each trimmed first, and only these three
                ' text columns change.
                .CommandText = "Update as_Pages set PageName=@PageName,Body=@BodyHTML,BodyHeading=@BodyHeading where(ID=@PageID) "
                .Parameters.Add("@PageName", Trim(Me.txtPageName.Text))
                .Parameters.Add("@BodyHTML", Trim(Me.EWE1.HTMLValue))
                .Parameters.Add("@BodyHeading", Trim(Me.txtPageHeading.Text))
                .Parameters.Add("@PageID", CInt(Me.lblPageID.Text))
                .CommandType = CommandType.Text
                .Connection = conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sconn
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                .ExecuteNonQuery()
            End With
        End If

        GetContactData()
        GetData()

        ' CheckForValidUpdate returns 1 when the page is 268 itself or lies anywhere under it. In
        ' that case Copydata(222, 268) replaces everything under 222 with a copy of 268's content
        ' and descendants. Worked case: editing 268 copies it onto 222. The second check then
        ' searches 222's new copies, which all have fresh IDs, so 268 is not found and nothing is
        ' copied back.
        Dim checkvalue As Integer = CheckForValidUpdate(CInt(lblPageID.Text), 268)
        If checkvalue = 1 Then
            Copydata(222, 268)
        End If
        ' Runs after the first copy. Editing 222 or any page under it copies that subtree back
        ' onto 268.
        checkvalue = CheckForValidUpdate(CInt(lblPageID.Text), 222)
        If checkvalue = 1 Then
            Copydata(268, 222)
        End If
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Adds a delete confirmation to the link in column 3 of each item, alternating or edit row.
    ''' Header rows return early, and footer or pager rows fail the type check. Column 3's first
    ''' control must be a LinkButton, or the cast throws.
    ''' </summary>
    Private Sub DG_RelatedContacts_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_RelatedContacts.ItemCreated

        If e.Item.ItemType = ListItemType.Header Then Return

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.EditItem Then
            Dim lnkbutt As LinkButton = CType(e.Item.Cells(3).Controls(0), LinkButton)
            lnkbutt.Attributes.Add("onClick", "return confirm('Are you you sure to delete this contact?');")
        End If


    End Sub

    ''' <summary>
    ''' Leaves edit mode: column 3, hidden while editing, is shown again and no row stays in edit
    ''' mode. The grid redraws only through the rebind at the end of GetData, so both reload calls
    ''' are needed.
    ''' </summary>
    Private Sub DG_RelatedContacts_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedContacts.CancelCommand
        With Me.DG_RelatedContacts
            .Columns(3).Visible = True
            .EditItemIndex = -1
        End With
        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Column 3 is hidden while a row is being edited, and the chosen row goes into edit mode. The
    ''' rebind from GetData is what renders the edit controls.
    ''' </summary>
    Private Sub DG_RelatedContacts_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedContacts.EditCommand
        With Me.DG_RelatedContacts
            .Columns(3).Visible = False
            .EditItemIndex = e.Item.ItemIndex
        End With
        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' The row's key comes from the grid's DataKeys at the clicked item index, so DataKeyField must
    ''' hold the contact ID. The delete runs the adapter's DelRelContacts command directly, not
    ''' through an adapter update.
    ''' </summary>
    Private Sub DG_RelatedContacts_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedContacts.DeleteCommand
        With Me.daRelatedContacts.DeleteCommand
            .Parameters("@ContactID").Value = CInt(Me.DG_RelatedContacts.DataKeys(e.Item.ItemIndex))
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            .ExecuteNonQuery()
        End With
        With Me.DG_RelatedContacts
            .Columns(3).Visible = True
            .EditItemIndex = -1
        End With
        GetContactData()
        GetData()

    End Sub

    Private Sub DG_RelatedContacts_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedContacts.UpdateCommand
        ' In edit mode, the first control of cells 0 and 1 must be the text boxes holding the
        ' heading and the info text. Both values are trimmed before being sent to SetRelContacts.
        Dim txthead As TextBox = CType(e.Item.Cells(0).Controls(0), TextBox)
        Dim txtinfo As TextBox = CType(e.Item.Cells(1).Controls(0), TextBox)
        With Me.daRelatedContacts.UpdateCommand
            .Parameters("@ContactID").Value = CInt(Me.DG_RelatedContacts.DataKeys(e.Item.ItemIndex))
            .Parameters("@Heading").Value = Trim(txthead.Text)
            .Parameters("@InfoText").Value = Trim(txtinfo.Text)
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            .ExecuteNonQuery()

        End With
        With Me.DG_RelatedContacts
            .Columns(3).Visible = True
            .EditItemIndex = -1
        End With
        GetContactData()
        GetData()
    End Sub

    Private Sub DG_RelatedLinks_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DG_RelatedLinks.SelectedIndexChanged

    End Sub


    Private Sub DG_RelatedLinks_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedLinks.UpdateCommand

        Dim txthead As TextBox = CType(e.Item.Cells(0).Controls(0), TextBox)
        Dim txtinfo As TextBox = CType(e.Item.Cells(1).FindControl("TextBox1"), TextBox)

        With Me.daContactLinks.UpdateCommand
            .Parameters("@LinkName").Value = Trim(txthead.Text)
            .Parameters("@LinkURL").Value = Trim(txtinfo.Text)
            .Parameters("@LinkPic").Value = ""
            .Parameters("@Original_ID").Value = CInt(Me.DG_RelatedLinks.DataKeys(e.Item.ItemIndex))

            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If

            .ExecuteNonQuery()
        End With
        With Me.DG_RelatedLinks
            .Columns(3).Visible = True
            .EditItemIndex = -1
        End With
        GetContactData()
        GetData()

    End Sub

    Private Sub DG_RelatedLinks_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedLinks.CancelCommand
        With Me.DG_RelatedLinks
            .Columns(3).Visible = True
            .EditItemIndex = -1
        End With
        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Deletes the link whose key is in DataKeys at the clicked index through cmdCL_Delete, leaves
    ''' edit mode and reloads the page.
    ''' </summary>
    Private Sub DG_RelatedLinks_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedLinks.DeleteCommand
        With Me.daContactLinks.DeleteCommand
            .Parameters("@Original_ID").Value = CInt(Me.DG_RelatedLinks.DataKeys(e.Item.ItemIndex))
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            .ExecuteNonQuery()
        End With
        With Me.DG_RelatedLinks
            .EditItemIndex = -1
        End With
        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' The same edit-mode switch as the contacts grid: column 3 is hidden and the row opens for
    ''' editing once GetData rebinds.
    ''' </summary>
    Private Sub DG_RelatedLinks_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_RelatedLinks.EditCommand
        With Me.DG_RelatedLinks
            .Columns(3).Visible = False
            .EditItemIndex = e.Item.ItemIndex
        End With
        GetContactData()
        GetData()
    End Sub

    ''' <summary>
    ''' Adds the delete-link confirmation to column 3 of item, alternating and edit rows, in the
    ''' same way as for contacts.
    ''' </summary>
    Private Sub DG_RelatedLinks_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_RelatedLinks.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then Return

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.EditItem Then
            Dim lnkbutt As LinkButton = CType(e.Item.Cells(3).Controls(0), LinkButton)
            lnkbutt.Attributes.Add("onClick", "return confirm('Are you you sure to delete this link?');")
        End If
    End Sub

    ''' <summary>
    ''' Uploads a new top picture for the page in lblPageID. The content type reported by the
    ''' browser must be one of the listed image types, and the file's extension must pass
    ''' IsImageExtension. The file is then saved beside the application folder and its relative path
    ''' is stored in TopPicture. Errors are written into the response, and the page is reloaded
    ''' whenever a file name was posted.
    ''' </summary>
    Private Sub btnTopPicUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTopPicUpdate.Click
        Dim cmd As New SqlCommand()
        Dim TopImageStoragePath As String

        Dim file As HttpPostedFile = Me.TopPicture.PostedFile
        Dim extension As String


        ' An empty file name means no file was chosen. In that case only the connection is closed
        ' and the page is not reloaded.
        If file.FileName <> "" Then
            Dim mimetype As String = Trim(file.ContentType.ToLower)
            If mimetype = "image/gif" Or mimetype = "image/pjpg" Or mimetype = "image/jpeg" _
                  Or mimetype = "image/pjpeg" Or mimetype = "image/jpg" Or mimetype = "image/png" _
                  Or mimetype = "image/x-png" Or mimetype = "image/bmp" Then

                Try
                    extension = System.IO.Path.GetExtension(file.FileName)
                    ' Exit Try leaves the block without saving anything, and the reload below
                    ' still runs.
                    If Not IsImageExtension(extension) Then Exit Try
                    ' Worked case: page 57 and photo.JPG give \contents\images\57top.JPG. The file
                    ' is saved under Server.MapPath("..") and stored as
                    ' .\contents\images\57top.JPG. The name depends only on the page and the
                    ' extension, so a later upload with the same extension overwrites the file.
                    TopImageStoragePath = "\contents\images\" & Trim(Me.lblPageID.Text) & "top" & extension

                    file.SaveAs(Server.MapPath("..") & TopImageStoragePath)

                    With cmd
                        .CommandText = "Update as_Pages Set TopPicture=@TopPicture where ID=" & CInt(Trim(Me.lblPageID.Text))
                        ' imgTop_PreRender relies on the leading dot: it removes the first two
                        ' characters and prefixes ..\ to build the URL.
                        .Parameters.AddWithValue("@TopPicture", "." & TopImageStoragePath)
                        .CommandType = CommandType.Text
                        .Connection = Conn
                        If Conn.State = ConnectionState.Closed Then
                            Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                            Try
                                Conn.ConnectionString = sconn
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
        End If
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Uploads a right picture in the same way as the top picture and stores the description from
    ''' txtImageDesc together with the path. With no file chosen, only RightPicDesc is updated and
    ''' the page is not reloaded.
    ''' </summary>
    Private Sub btnRightPicUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRightPicUpdate.Click
        Dim cmd As New SqlCommand()
        Dim RightImageStoragePath As String

        Dim file As HttpPostedFile = Me.RightPicture.PostedFile
        Dim extension As String


        If file.FileName <> "" Then
            Dim mimetype As String = Trim(file.ContentType.ToLower)
            If mimetype = "image/gif" Or mimetype = "image/pjpg" Or mimetype = "image/jpeg" _
                  Or mimetype = "image/pjpeg" Or mimetype = "image/jpg" _
                  Or mimetype = "image/bmp" Or mimetype = "image/png" Or mimetype = "image/x-png" Then

                Try
                    extension = System.IO.Path.GetExtension(file.FileName)
                    If Not IsImageExtension(extension) Then Exit Try
                    ' Worked case: page 57 and map.png give \contents\images\57right.png, stored
                    ' as .\contents\images\57right.png.
                    RightImageStoragePath = "\contents\images\" & Trim(Me.lblPageID.Text) & "right" & extension

                    file.SaveAs(Server.MapPath("..") & RightImageStoragePath)

                    With cmd
                        .CommandText = "Update as_Pages Set  RightPicDesc=@RightPicDesc , RightPicture=@RightPicture where ID=" & CInt(Trim(Me.lblPageID.Text))
                        .Parameters.AddWithValue("@RightPicDesc", Trim(Me.txtImageDesc.Text))
                        .Parameters.AddWithValue("@RightPicture", "." & RightImageStoragePath)
                        .CommandType = CommandType.Text
                        .Connection = Conn
                        If Conn.State = ConnectionState.Closed Then
                            Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                            Try
                                Conn.ConnectionString = sconn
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
        Else
            ' With no file, only the description is updated, so the caption can change without
            ' uploading the image again.
            With cmd
                .CommandText = "Update as_Pages Set  RightPicDesc=@RightPicDesc where ID=" & CInt(Trim(Me.lblPageID.Text))
                .Parameters.AddWithValue("@RightPicDesc", Trim(Me.txtImageDesc.Text))
                .CommandType = CommandType.Text
                .Connection = Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sconn
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                .ExecuteNonQuery()
            End With
        End If
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub


    ''' <summary>
    ''' Runs after all events, so it sees the URL bound by the latest GetData. A stored path such as
    ''' .\contents\images\57top.jpg loses its first two characters and gets ..\ in front, giving
    ''' ..\contents\images\57top.jpg. An empty value shows noimage.jpg. A non-empty value shorter
    ''' than two characters makes Substring throw.
    ''' </summary>
    Private Sub imgTop_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgTop.PreRender
        Dim imgobject As System.Web.UI.WebControls.Image
        imgobject = CType(sender, System.Web.UI.WebControls.Image)
        If imgobject.ImageUrl.Length > 0 Then
            imgobject.ImageUrl = imgobject.ImageUrl.Substring(2)
            imgobject.ImageUrl = "..\" & imgobject.ImageUrl
        Else
            imgobject.ImageUrl = "..\contents\images\noimage.jpg"
        End If
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    Private Sub imgRight_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgRight.PreRender
        Dim imgobject As System.Web.UI.WebControls.Image
        imgobject = CType(sender, System.Web.UI.WebControls.Image)
        If imgobject.ImageUrl.Length > 0 Then
            imgobject.ImageUrl = imgobject.ImageUrl.Substring(2)
            ' The current second (0 to 59) is appended as a query string so the URL changes
            ' between requests and the browser fetches a replaced image again. For example, at
            ' 10:15:42 the URL ends in 57right.png?42.
            imgobject.ImageUrl = "..\" & imgobject.ImageUrl & "?" & System.DateTime.Now.Second.ToString
        Else
            imgobject.ImageUrl = "..\contents\images\noimage.jpg"
        End If
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
        'querystring so that we can reload image
    End Sub

    ''' <summary>
    ''' Raised by the contact user control after it adds a contact; reloading and rebinding shows
    ''' the new row.
    ''' </summary>
    Private Sub AddRelContact1_ContactAdded() Handles AddRelContact1.ContactAdded
        GetContactData()
        GetData()
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub


    ''' <summary>
    ''' The same refresh, after the links user control adds a link.
    ''' </summary>
    Private Sub AddRelLinks1_LinkAdded() Handles AddRelLinks1.LinkAdded
        GetContactData()
        GetData()
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Clears TopPicture for the page in lblPageID and reloads, but only when a path is stored.
    ''' Convert.ToString turns a null column or a missing row into an empty string, and in that case
    ''' nothing happens.
    ''' </summary>
    Private Sub lnkTopPicRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTopPicRemove.Click
        Dim cmd As New SqlCommand()
        Dim filepath As String
        With cmd
            .CommandText = "Select TopPicture from as_Pages where ID=" & CInt(Trim(Me.lblPageID.Text))
            .CommandType = CommandType.Text
            .Connection = Conn
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            filepath = Convert.ToString(.ExecuteScalar)
            If filepath.Length > 0 Then
                Try
                    '/ Remove the first .
                    filepath = filepath.Substring(1)
                Catch ex As Exception
                End Try

                .CommandText = "Update as_Pages Set TopPicture='' where ID=" & CInt(Trim(Me.lblPageID.Text))
                .CommandType = CommandType.Text
                .Connection = Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sconn
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                .ExecuteNonQuery()
                GetContactData()
                GetData()
            End If
        End With
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If


    End Sub

    ''' <summary>
    ''' Works like the top-picture removal, but clears both RightPicture and RightPicDesc in one
    ''' statement.
    ''' </summary>
    Private Sub lnkRightPicRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRightPicRemove.Click
        Dim cmd As New SqlCommand()
        Dim filepath As String
        With cmd
            .CommandText = "Select RightPicture from as_Pages where ID=" & CInt(Trim(Me.lblPageID.Text))
            .CommandType = CommandType.Text
            .Connection = Conn
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            filepath = Convert.ToString(.ExecuteScalar)
            If filepath.Length > 0 Then
                Try
                    filepath = filepath.Substring(1)
                Catch ex As Exception
                End Try

                .CommandText = "Update as_Pages Set RightPicDesc='' , RightPicture='' where ID=" & CInt(Trim(Me.lblPageID.Text))
                .CommandType = CommandType.Text
                .Connection = Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sconn
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                .ExecuteNonQuery()
                GetContactData()
                GetData()
            End If
        End With
        If conn.State = ConnectionState.Open Then
            Conn.Close()
        End If

    End Sub

    ''' <summary>
    ''' Disposes Conn only if some path left it open; the handlers normally close it themselves.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If Conn.State = ConnectionState.Open Then
            Conn.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Stores the current page ID in Session under ClassPageID before redirecting, so the value
    ''' reaches the next page without a query string.
    ''' </summary>
    Private Sub lnkClassAssignments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClassAssignments.Click
        Session("ClassPageID") = Me.lblPageID.Text
        Response.Redirect("ClassAssignments.aspx", True)
    End Sub

    ''' <summary>
    ''' Opens the calendar view for this page, always with Level=1.
    ''' </summary>
    Private Sub lnkViewCalendar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkViewCalendar.Click
        Response.Redirect("ViewCalender.aspx?ID=" & Me.lblPageID.Text & "&Level=1&view=Calendar", True)
    End Sub

    Private Sub Btndelchild_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''copy data to the other top level'.............
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub Copydata(ByVal pageno_todelete As Integer, ByVal pageno_tocopyfrom As Integer)
        ' The order matters. First every descendant of the destination is deleted, while the
        ' destination row itself stays. Then the destination row is overwritten with the source's
        ' content. Finally the source's descendants are recreated under the destination with new
        ' IDs. Worked case with Copydata(222, 268): the old pages below 222 are gone, 222 takes
        ' 268's body and pictures, and each page below 268 gets a copy below 222.
        DeleteChildPage(pageno_todelete)
        CopyPageLevelContents(pageno_todelete, pageno_tocopyfrom)
        InsertChildPagesData(pageno_tocopyfrom, 0, pageno_todelete)
    End Sub
    ''' <summary>
    ''' Deletes every descendant of pageno, depth first, but never the pageno row itself. Worked
    ''' case: 222 has child 300, which has child 301. The call recurses into 300, deletes 301,
    ''' returns, then deletes 300, leaving 222.
    ''' </summary>
    Private Sub DeleteChildPage(ByVal pageno As Integer)
        Dim GetIDCommand As New SqlCommand()
        Dim GetIDAdapter As New SqlDataAdapter()

        Dim DeletePageCommand As New SqlCommand()
        Dim ds As New DataSet()

        Dim chkscompany As String
        Dim chkemployee As String
        Dim ID As Integer

        GetIDCommand.CommandText = "select ID from as_pages where ParentID = " & pageno
        GetIDCommand.CommandType = CommandType.Text
        GetIDCommand.Connection = Conn
        If Conn.State = ConnectionState.Closed Then
            Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Try
                Conn.ConnectionString = sconn
            Catch ex As Exception
            End Try
            Conn.Open()
        End If
        chkscompany = GetIDCommand.ExecuteScalar()
        GetIDAdapter = New SqlDataAdapter(GetIDCommand)
        ' All children are read into memory before any deletion, so removing rows inside the loop
        ' does not disturb the list being walked.
        GetIDAdapter.Fill(ds)
        If ds.Tables(0).Rows.Count > 0 Then
            For row As Integer = 0 To ds.Tables(0).Rows.Count - 1
                ID = System.Convert.ToInt32(ds.Tables(0).Rows(row)("ID").ToString())
                ' The recursion comes before the delete, so grandchildren go first and a child's
                ' row is removed only after every row below it. ParentID links must form a tree,
                ' since a cycle would recurse without end.
                DeleteChildPage(ID)
                pageno = System.Convert.ToInt32(ds.Tables(0).Rows(row)("ID").ToString())
                DeletePageCommand.CommandText = "delete from as_pages where ID =" & pageno
                DeletePageCommand.CommandType = CommandType.Text
                DeletePageCommand.Connection = Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sconn
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If
                DeletePageCommand.ExecuteNonQuery()

            Next row
        End If

    End Sub
    ''' <summary>
    ''' Returns 1 when checkfor equals checkIn or is found anywhere below checkIn in the ParentID
    ''' tree, and 0 otherwise. Worked case: checkfor 57 and checkIn 268, where 268 has children 270
    ''' and 271 and 57 is under 271. The search of 270's subtree returns 0, the recursion into 271
    ''' finds 57 and returns 1, and the loop keeps 1 without searching further.
    ''' </summary>
    Private Function CheckForValidUpdate(ByVal checkfor As Integer, ByVal checkIn As Integer) As Integer
        Dim GetIDCommand As New SqlCommand()
        Dim GetIDAdapter As New SqlDataAdapter()

        Dim DeletePageCommand As New SqlCommand()
        Dim ds As New DataSet()

        Dim chkscompany As String
        Dim chkemployee As String
        Dim ID As Integer
        Dim chkvalue As Integer

        ' A page counts as inside its own subtree, so editing the root page itself triggers the
        ' copy.
        If checkfor = checkIn Then
            chkvalue = 1
            Return chkvalue
        End If

        GetIDCommand.CommandText = "select ID from as_pages where ParentID = " & checkIn
        GetIDCommand.CommandType = CommandType.Text
        GetIDCommand.Connection = Conn
        If Conn.State = ConnectionState.Closed Then
            Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Try
                Conn.ConnectionString = sconn
            Catch ex As Exception
            End Try
            Conn.Open()
        End If
        chkscompany = GetIDCommand.ExecuteScalar()
        GetIDAdapter = New SqlDataAdapter(GetIDCommand)
        GetIDAdapter.Fill(ds)
        If ds.Tables(0).Rows.Count > 0 Then
            For row As Integer = 0 To ds.Tables(0).Rows.Count - 1
                ID = System.Convert.ToInt32(ds.Tables(0).Rows(row)("ID").ToString())
                If ID = checkfor Then
                    chkvalue = 1
                    Return chkvalue
                Else
                    ' Once a branch has returned 1, later siblings are not searched, and 1 is
                    ' returned after the loop ends.
                    If chkvalue = 0 Then
                        chkvalue = CheckForValidUpdate(checkfor, ID)
                    End If
                End If
            Next row
        End If
        Return chkvalue
    End Function
    ''' <summary>
    ''' Overwrites the destination page's row with the source's body, heading, picture paths,
    ''' picture description and page type, and sets CanDelete to 1. PageName is read but is not part
    ''' of the update, so the destination keeps its own name. The picture columns are copied as
    ''' paths, so both pages point at the same image files. If the source row is missing, nothing
    ''' changes.
    ''' </summary>
    Private Sub CopyPageLevelContents(ByVal pageno_des As Integer, ByVal pageno_source As Integer)
        Dim GetIDCommand As New SqlCommand()
        Dim GetIDAdapter As New SqlDataAdapter()

        Dim DeletePageCommand As New SqlCommand()
        Dim ds As New DataSet()
        Dim stringcommand As String
        Dim chkscompany As String
        Dim chkemployee As String
        Dim ID As Integer
        Dim chkvalue As Integer
        Dim pagename As String = "", body As String = "", bodyheading As String = "", toppicture As String = "", rightpicture As String = "", rightpicturedesc As String = "", pagetype As String = ""

        GetIDCommand.CommandText = "select * from as_pages where ID = " & pageno_source
        GetIDCommand.CommandType = CommandType.Text
        GetIDCommand.Connection = Conn
        If Conn.State = ConnectionState.Closed Then
            Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Try
                Conn.ConnectionString = sconn
            Catch ex As Exception
            End Try
            Conn.Open()
        End If


        GetIDAdapter = New SqlDataAdapter(GetIDCommand)
        GetIDAdapter.Fill(ds)
        If ds.Tables(0).Rows.Count > 0 Then

            ' Each column is read in its own Try because a null column cannot be converted to
            ' String and throws. The empty Catch leaves that field as an empty string, so one null
            ' value does not stop the other columns from being copied.
            Try
                pagename = ds.Tables(0).Rows(0)("PageName")
            Catch
            End Try
            Try
                body = ds.Tables(0).Rows(0)("Body")
            Catch
            End Try
            Try
                bodyheading = ds.Tables(0).Rows(0)("BodyHeading")
            Catch

            End Try
            Try
                toppicture = ds.Tables(0).Rows(0)("TopPicture")
            Catch

            End Try
            Try
                rightpicture = ds.Tables(0).Rows(0)("RightPicture")
            Catch

            End Try
            Try
                ID = pageno_des
            Catch

            End Try
            Try
                rightpicturedesc = ds.Tables(0).Rows(0)("RightPicDesc")
            Catch

            End Try
            Try
                pagetype = ds.Tables(0).Rows(0)("PageType")
            Catch

            End Try
            Try
                chkvalue = 1
            Catch

            End Try
            stringcommand = "update as_pages SET "
            stringcommand &= "Body	 = @Body"
            stringcommand &= ",BodyHeading 	 = @BodyHeading"
            stringcommand &= ",TopPicture	 = @TopPicture"
            stringcommand &= ",RightPicture	 = @RightPicture"
            stringcommand &= ",RightPicDesc	 = @RightPicDesc"
            stringcommand &= ",PageType	 = @PageType"
            ' CanDelete and the destination ID are integers joined into the SQL text. All copied
            ' text goes in as parameters, with & "" guarding against Nothing.
            stringcommand &= ",CanDelete = " & chkvalue
            stringcommand &= " WHERE ( ID = " & pageno_des & ")"
            DeletePageCommand.CommandText = stringcommand
            DeletePageCommand.Parameters.AddWithValue("@Body", body & "")
            DeletePageCommand.Parameters.AddWithValue("@BodyHeading", bodyheading & "")
            DeletePageCommand.Parameters.AddWithValue("@TopPicture", toppicture & "")
            DeletePageCommand.Parameters.AddWithValue("@RightPicture", rightpicture & "")
            DeletePageCommand.Parameters.AddWithValue("@RightPicDesc", rightpicturedesc & "")
            DeletePageCommand.Parameters.AddWithValue("@PageType", pagetype & "")
            DeletePageCommand.CommandType = CommandType.Text
            DeletePageCommand.Connection = Conn
            If Conn.State = ConnectionState.Closed Then
                Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                Try
                    Conn.ConnectionString = sconn
                Catch ex As Exception
                End Try
                Conn.Open()
            End If
            DeletePageCommand.ExecuteNonQuery()
        End If

    End Sub
    ''' <summary>
    ''' Copies every descendant of childpageno so that the copies sit under Newparentpageno, going
    ''' one level deeper with each recursive call. Worked case InsertChildPagesData(268, 0, 222):
    ''' child 270 of 268 is inserted with ParentID 222 and gets new ID 900. The call then recurses
    ''' as (270, 268, 900) to copy 270's children under 900.
    ''' </summary>
    Private Sub InsertChildPagesData(ByVal childpageno As Integer, ByVal parentpageno As Integer, ByVal Newparentpageno As Integer)

        Dim GetIDCommand As New SqlCommand()
        Dim GetIDCommand_selection As New SqlCommand()
        Dim insertcommand As New SqlCommand()
        Dim GetIDAdapter As New SqlDataAdapter()

        Dim ds As New DataSet()
        Dim ds_selection As New DataSet()
        Dim stringcommand As String
        Dim chkscompany As String
        Dim chkemployee As String
        Dim ID, checkid As Integer
        Dim chkvalue As Integer
        Dim pagename, body, bodyheading, toppicture, rightpicture, rightpicturedesc, pagetype As String

        GetIDCommand.CommandText = "select ID from as_pages where ParentID = " & childpageno
        GetIDCommand.CommandType = CommandType.Text
        GetIDCommand.Connection = Conn
        If Conn.State = ConnectionState.Closed Then
            Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
            Try
                Conn.ConnectionString = sconn
            Catch ex As Exception
            End Try
            Conn.Open()
        End If
        GetIDAdapter = New SqlDataAdapter(GetIDCommand)
        ' The list of child IDs is read in full first, so rows inserted during the loop are never
        ' added to it.
        GetIDAdapter.Fill(ds)
        If ds.Tables(0).Rows.Count > 0 Then
            For row As Integer = 0 To ds.Tables(0).Rows.Count - 1

                GetIDCommand_selection.CommandText = "select * from as_pages where ID = " & System.Convert.ToInt32(ds.Tables(0).Rows(row)("ID").ToString())
                GetIDCommand_selection.CommandType = CommandType.Text
                GetIDCommand_selection.Connection = Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sconn
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If

                GetIDAdapter = New SqlDataAdapter(GetIDCommand_selection)
                ' ds_selection is never cleared, so each Fill appends one more row. After the
                ' fetch for index row, the table holds row+1 rows and Rows(row) is the row just
                ' fetched, which is why the reads below index by row.
                GetIDAdapter.Fill(ds_selection)
                ' The fields are reset on each pass so that a null column on this child cannot
                ' inherit the previous child's value.
                pagename = "" : body = "" : bodyheading = "" : toppicture = "" : rightpicture = "" : rightpicturedesc = "" : pagetype = ""
                Try
                    pagename = ds_selection.Tables(0).Rows(row)("PageName")
                Catch

                End Try
                Try
                    body = ds_selection.Tables(0).Rows(row)("Body")
                Catch

                End Try
                Try
                    bodyheading = ds_selection.Tables(0).Rows(row)("BodyHeading")
                Catch

                End Try
                Try
                    toppicture = ds_selection.Tables(0).Rows(row)("TopPicture")
                Catch

                End Try
                Try
                    rightpicture = ds_selection.Tables(0).Rows(row)("RightPicture")
                Catch

                End Try
                Try
                    ID = Newparentpageno
                Catch

                End Try
                Try
                    rightpicturedesc = ds_selection.Tables(0).Rows(row)("RightPicDesc")
                Catch

                End Try
                Try
                    pagetype = ds_selection.Tables(0).Rows(row)("PageType")
                Catch

                End Try
                Try
                    chkvalue = 1
                Catch

                End Try


                stringcommand = "insert into as_pages ( PageName,Body,BodyHeading,TopPicture,RightPicture,"
                stringcommand &= "ParentID,RightPicDesc,PageType,CanDelete)values(@PageName,@Body,@BodyHeading,@TopPicture"
                ' The new ParentID and CanDelete are integers joined into the text. Select
                ' @@identity returns the identity value created by the insert, which is read as
                ' the new page's ID.
                stringcommand &= ",@RightPicture," & ID & ",@RightPicDesc,@PageType," & chkvalue & "); Select @@identity;"
                insertcommand.CommandText = stringcommand
                insertcommand.Parameters.Clear()
                insertcommand.Parameters.AddWithValue("@PageName", pagename & "")
                insertcommand.Parameters.AddWithValue("@Body", body & "")
                insertcommand.Parameters.AddWithValue("@BodyHeading", bodyheading & "")
                insertcommand.Parameters.AddWithValue("@TopPicture", toppicture & "")
                insertcommand.Parameters.AddWithValue("@RightPicture", rightpicture & "")
                insertcommand.Parameters.AddWithValue("@RightPicDesc", rightpicturedesc & "")
                insertcommand.Parameters.AddWithValue("@PageType", pagetype & "")
                insertcommand.CommandType = CommandType.Text
                insertcommand.Connection = Conn
                If Conn.State = ConnectionState.Closed Then
                    Dim sconn As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
                    Try
                        Conn.ConnectionString = sconn
                    Catch ex As Exception
                    End Try
                    Conn.Open()
                End If

                ' The new ID becomes the parent for the recursive copy of this child's own
                ' children, which keeps the copied tree in the same shape as the source.
                checkid = Convert.ToInt32(insertcommand.ExecuteScalar())
                InsertChildPagesData(System.Convert.ToInt32(ds_selection.Tables(0).Rows(row)("ID").ToString()), childpageno, checkid)

            Next row

        End If
    End Sub
    ''' <summary>
    ''' Trims the input and replaces each single quote with a backtick; a doubled quote becomes two
    ''' backticks. Worked cases: it's becomes it`s, and a''b becomes a``b, because the pair at
    ''' positions 2 and 3 is replaced together and the search resumes at position 4. Input without
    ''' quotes is returned trimmed.
    ''' </summary>
    Function ReplaceQuotes(ByVal chkStr As String) As String
        chkStr = Trim(chkStr)
        Dim ReplaceString As String

        Dim aPos As Integer
        aPos = InStr(chkStr, "'")
        Do Until aPos = 0
            ReplaceString = Mid(chkStr, aPos + 1)
            ReplaceString = Left(ReplaceString, 1)
            If ReplaceString = "'" Then
                chkStr = Mid(chkStr, 1, aPos - 1) & "``" & Mid(chkStr, aPos + 2)
            Else
                chkStr = Mid(chkStr, 1, aPos - 1) & "`" & Mid(chkStr, aPos + 1)
            End If
            ' The search resumes two characters on. After a single replacement the next character
            ' is known not to be a quote, so no quote is missed.
            aPos = InStr(aPos + 2, chkStr, "'")
        Loop
        Return chkStr
    End Function
    ''' <summary>
    ''' A case-insensitive whitelist of the extensions accepted for picture uploads. &amp; "" turns
    ''' Nothing into an empty string, and an empty extension (a file name with no dot) returns
    ''' False.
    ''' </summary>
    Private Function IsImageExtension(ByVal extension As String) As Boolean
        Select Case (extension & "").ToLower()
            Case ".gif", ".jpg", ".jpeg", ".png", ".bmp"
                Return True
        End Select
        Return False
    End Function
    Private Sub CopyChildPages(ByVal pageno_des As Integer, ByVal pageno_source As Integer)
    End Sub

End Class
