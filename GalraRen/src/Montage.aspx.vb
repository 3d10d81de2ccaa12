Imports System.Data.SqlClient


''' <summary>
''' Content page that fills its data sets from the GetPageFullInfo, GetPage and GetRelContacts
''' procedures, then binds the whole page and marks the current entries in the navigation lists.
''' </summary>
Public Class Calender
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' One connection shared by all three adapters and by every ad hoc command in the ItemCreated
    ''' handlers, which open it themselves and close it at the end of each item.
    ''' </summary>
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' Top navigation list. Its ItemCreated handler gives the current entry the nav1linkon class,
    ''' and its ItemCommand redirects with Level=1.
    ''' </summary>
    Protected WithEvents DL_SubPages As System.Web.UI.WebControls.DataList
    ''' <summary>
    ''' Second navigation list. Its ItemCreated handler marks the current entry with nav2linkon and
    ''' inserts a table of child links, and its ItemCommand redirects with Level=2.
    ''' </summary>
    Protected WithEvents DL_LinkPages As System.Web.UI.WebControls.DataList
    Protected WithEvents lblBodyHeading As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Runs GetPageFullInfo. The mappings rename only the first result set to GetPageFullInfo, so
    ''' the second and third sets land in tables named Table1 and Table2, which the ItemCreated
    ''' handlers read.
    ''' </summary>
    Protected WithEvents daGetPage As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdGPFI_Select As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Typed data set filled from GetPageFullInfo. Its Table1 and Table2 decide which navigation
    ''' entries are marked, and the first row of Table2 also picks the contacts page.
    ''' </summary>
    Protected WithEvents DsGetPageInfo1 As galraren.dsGetPageInfo
    Protected WithEvents lblPageHeading As System.Web.UI.WebControls.Label
    Protected WithEvents daRelContacts As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdRC_Select As System.Data.SqlClient.SqlCommand
    Protected WithEvents DsGetRelContacts1 As galraren.dsGetRelContacts
    ''' <summary>
    ''' Runs GetPage into the untyped DsGetPageforBinding1, where the first result set is mapped to
    ''' a table named GetPage and read as Tables(0).
    ''' </summary>
    Protected WithEvents daGetPageforBinding As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdGPFB_Select As System.Data.SqlClient.SqlCommand
    Protected WithEvents imgTop As System.Web.UI.WebControls.Image
    Protected WithEvents imgRight As System.Web.UI.WebControls.Image
    Protected WithEvents lblPicDesc As System.Web.UI.WebControls.Label
    Protected WithEvents EventCalender As System.Web.UI.WebControls.Calendar

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.daGetPage = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdGPFI_Select = New System.Data.SqlClient.SqlCommand
        Me.DsGetPageInfo1 = New galraren.dsGetPageInfo
        Me.daRelContacts = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdRC_Select = New System.Data.SqlClient.SqlCommand
        Me.DsGetRelContacts1 = New galraren.dsGetRelContacts
        Me.daGetPageforBinding = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdGPFB_Select = New System.Data.SqlClient.SqlCommand
        CType(Me.DsGetPageInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsGetRelContacts1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=galraren;persist security info=False;use" & _
        "r id=sa;workstation id=devpc.example;packet size=4096"
        '
        'daGetPage
        '
        Me.daGetPage.SelectCommand = Me.cmdGPFI_Select
        Me.daGetPage.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetPageFullInfo", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")}), New System.Data.Common.DataTableMapping("Table1", "Table1", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")}), New System.Data.Common.DataTableMapping("Table2", "Table2", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")}), New System.Data.Common.DataTableMapping("Table3", "Table3", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("Page_ID", "Page_ID"), New System.Data.Common.DataColumnMapping("LinkName", "LinkName"), New System.Data.Common.DataColumnMapping("LinkURL", "LinkURL"), New System.Data.Common.DataColumnMapping("LinkPic", "LinkPic")}), New System.Data.Common.DataTableMapping("Table4", "Table4", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")}), New System.Data.Common.DataTableMapping("Table5", "Table5", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")}), New System.Data.Common.DataTableMapping("Table6", "Table6", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")}), New System.Data.Common.DataTableMapping("Table7", "Table7", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("Page_ID", "Page_ID"), New System.Data.Common.DataColumnMapping("LinkName", "LinkName"), New System.Data.Common.DataColumnMapping("LinkURL", "LinkURL"), New System.Data.Common.DataColumnMapping("LinkPic", "LinkPic")}), New System.Data.Common.DataTableMapping("Table8", "Table8", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")}), New System.Data.Common.DataTableMapping("Table9", "Table9", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")}), New System.Data.Common.DataTableMapping("Table10", "Table10", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID")}), New System.Data.Common.DataTableMapping("Table11", "Table11", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("Page_ID", "Page_ID"), New System.Data.Common.DataColumnMapping("LinkName", "LinkName"), New System.Data.Common.DataColumnMapping("LinkURL", "LinkURL"), New System.Data.Common.DataColumnMapping("LinkPic", "LinkPic")})})
        '
        'cmdGPFI_Select
        '
        Me.cmdGPFI_Select.CommandText = "[GetPageFullInfo]"
        Me.cmdGPFI_Select.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGPFI_Select.Connection = Me.SqlConn
        Me.cmdGPFI_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGPFI_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGPFI_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Level", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'DsGetPageInfo1
        '
        Me.DsGetPageInfo1.DataSetName = "dsGetPageInfo"
        Me.DsGetPageInfo1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsGetPageInfo1.Namespace = "http://www.tempuri.org/dsGetPageInfo.xsd"
        '
        'daRelContacts
        '
        Me.daRelContacts.SelectCommand = Me.cmdRC_Select
        Me.daRelContacts.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetRelContacts", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("Page_ID", "Page_ID"), New System.Data.Common.DataColumnMapping("Heading", "Heading"), New System.Data.Common.DataColumnMapping("InfoText", "InfoText")})})
        '
        'cmdRC_Select
        '
        Me.cmdRC_Select.CommandText = "[GetRelContacts]"
        Me.cmdRC_Select.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdRC_Select.Connection = Me.SqlConn
        Me.cmdRC_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdRC_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'DsGetRelContacts1
        '
        Me.DsGetRelContacts1.DataSetName = "dsGetRelContacts"
        Me.DsGetRelContacts1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsGetRelContacts1.Namespace = "http://www.tempuri.org/dsGetRelContacts.xsd"
        '
        'daGetPageforBinding
        '
        Me.daGetPageforBinding.SelectCommand = Me.cmdGPFB_Select
        Me.daGetPageforBinding.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetPage", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID"), New System.Data.Common.DataColumnMapping("RightPicDesc", "RightPicDesc")}), New System.Data.Common.DataTableMapping("Table1", "Table1", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName")}), New System.Data.Common.DataTableMapping("Table2", "Table2", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID"), New System.Data.Common.DataColumnMapping("RightPicDesc", "RightPicDesc")}), New System.Data.Common.DataTableMapping("Table3", "Table3", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName")}), New System.Data.Common.DataTableMapping("Table4", "Table4", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName"), New System.Data.Common.DataColumnMapping("Body", "Body"), New System.Data.Common.DataColumnMapping("BodyHeading", "BodyHeading"), New System.Data.Common.DataColumnMapping("TopPicture", "TopPicture"), New System.Data.Common.DataColumnMapping("RightPicture", "RightPicture"), New System.Data.Common.DataColumnMapping("ParentID", "ParentID"), New System.Data.Common.DataColumnMapping("RightPicDesc", "RightPicDesc")}), New System.Data.Common.DataTableMapping("Table5", "Table5", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("PageName", "PageName")})})
        '
        'cmdGPFB_Select
        '
        Me.cmdGPFB_Select.CommandText = "[GetPage]"
        Me.cmdGPFB_Select.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGPFB_Select.Connection = Me.SqlConn
        Me.cmdGPFB_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGPFB_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGPFB_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Level", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        CType(Me.DsGetPageInfo1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsGetRelContacts1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' Runs before Page_Load, so the adapters, commands and data sets exist with the designer
    ''' connection string before Page_Load replaces that string and any query runs.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Reads ID and Level from the request and fills the page and binding data sets with that same
    ''' pair. It then sets the images and labels from the GetPage row and fills contacts, and binds
    ''' last so the ItemCreated handlers see filled data.
    ''' </summary>
    Private Sub GetPageData()

        Dim lPageID As Integer
        Dim lLevel As Integer

        ' CInt turns a missing query value (Nothing) into 0, but throws on a non-numeric or empty
        ' value.
        lPageID = CInt(Request("ID"))
        ' Level gets no fallback, so a missing Level is 0. With the default page 28, that makes
        ' DL_SubPages mark the entry matching the first row of Table1.
        lLevel = CInt(Request("Level"))

        ' A missing ID, or an ID of 0, falls back to page 28.
        If lPageID = 0 Then lPageID = 28

        ' GetPageFullInfo and GetPage take the same @PageID and @Level pair. The values set here
        ' live only for this request, since InitializeComponent builds new command objects each
        ' time.
        Me.daGetPage.SelectCommand.Parameters("@PageID").Value = lPageID
        Me.daGetPage.SelectCommand.Parameters("@Level").Value = lLevel

        ' Fill opens SqlConn if it is closed and closes it again afterwards. DsGetPageInfo1 is
        ' created afresh by InitializeComponent on each request, so this starts from empty tables.
        Me.daGetPage.Fill(Me.DsGetPageInfo1)

        With daGetPageforBinding
            .SelectCommand.Parameters("@PageID").Value = lPageID
            .SelectCommand.Parameters("@Level").Value = lLevel
            ' Fill adds rows to tables already in the data set, so clearing first keeps Rows(0)
            ' tied to this query.
            DsGetPageforBinding1.Clear()
            ' The first result set goes into the table named GetPage, which is Tables(0) below.
            ' Further sets keep the default names Table1 to Table5.
            .Fill(DsGetPageforBinding1)
        End With

        ' This throws when GetPage returns no row. TopPicture, RightPicture and BodyHeading are
        ' read without a DBNull check, so the row must hold non-null values there. Only
        ' RightPicDesc may be null.
        imgTop.ImageUrl = CStr(DsGetPageforBinding1.Tables(0).Rows(0).Item("TopPicture"))
        imgRight.ImageUrl = CStr(DsGetPageforBinding1.Tables(0).Rows(0).Item("RightPicture"))
        ' IIf evaluates both arguments, which does no harm here because reading a DBNull item does
        ' not throw. A DBNull description becomes an empty string and so hides the label below.
        lblPicDesc.Text = CStr(IIf(IsDBNull(DsGetPageforBinding1.Tables(0).Rows(0).Item("RightPicDesc")), String.Empty, DsGetPageforBinding1.Tables(0).Rows(0).Item("RightPicDesc")))

        lblBodyHeading.Text = CStr(DsGetPageforBinding1.Tables(0).Rows(0).Item("BodyHeading"))

        ' An empty URL hides the image and its description label rather than rendering empty
        ' elements.
        If imgTop.ImageUrl.Length = 0 Then
            Me.imgTop.Visible = False
        End If
        If imgRight.ImageUrl.Length = 0 Then
            imgRight.Visible = False
        End If
        If lblPicDesc.Text.Length = 0 Then
            lblPicDesc.Visible = False
        End If

        With daRelContacts
            ' Contacts are looked up by the first column of the first Table2 row, not by the
            ' requested ID. This throws if Table2 is empty.
            .SelectCommand.Parameters("@PageID").Value = CInt(DsGetPageInfo1.Table2.Rows(0).Item(0))
            ' DsGetRelContacts1 is also new on each request, so its rows come only from this call.
            .Fill(DsGetRelContacts1)
        End With

        ' This must come after every Fill, because the ItemCreated handlers read DsGetPageInfo1
        ' while the lists are being bound.
        Me.Page.DataBind()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This replaces the designer connection string on every request. It runs after
        ' InitializeComponent and before any query.
        Dim sConnection As String = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        ' Every adapter command and every ad hoc SqlCommand in the ItemCreated handlers uses this
        ' one connection object, so this assignment covers all queries on the page.
        SqlConn.ConnectionString = sConnection
        ' Data is loaded only on the first request. On postback the lists come back from view
        ' state and ItemCommand redirects.
        If Not Page.IsPostBack Then
            GetPageData()
        End If

    End Sub


    Private Sub DL_SubPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DL_SubPages.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Runs on postback when a control in an item raises a command. Response.Redirect ends the
    ''' current response, so nothing after it on this page runs. For example, an argument of 12
    ''' sends the browser to main.aspx?Level=1&amp;ID=12.
    ''' </summary>
    Private Sub DL_SubPages_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles DL_SubPages.ItemCommand
        If e.CommandName = "ParentPageName" Then
            ' The round trip through CInt means only an integer reaches the URL. A non-numeric
            ' argument throws.
            Response.Redirect("main.aspx?Level=1&ID=" & CStr(CInt(e.CommandArgument)))
        End If
    End Sub

    Private Sub DL_LinkPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DL_LinkPages.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' This relies on the item template holding a LinkButton at Controls(1) and a LiteralControl at
    ''' Controls(2). Any other layout makes the casts throw.
    ''' </summary>
    Private Sub DL_LinkPages_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles DL_LinkPages.ItemCreated
        Dim iPageID As Integer
        ' DataItem holds a DataRowView only while the list is being data bound. When items are
        ' rebuilt from view state on postback, it is Nothing.
        Dim drv As DataRowView = DirectCast(e.Item.DataItem, DataRowView)

        ' Level 1 marks the item matching Table2's first row and lists its children with Level=2
        ' links. Level 2 marks the requested item and lists its children with Level=3 links. Level
        ' 3 marks the requested page's parent and lists the siblings.
        If DsGetPageInfo1.Table2.Rows.Count > 0 Then
            ' On postback DsGetPageInfo1 is never filled, so Table2 is empty and the check above
            ' skips this block, which keeps drv, then Nothing, from being read. Because And
            ' evaluates both sides, drv("ID") is read for every item whenever the table has rows.
            If CInt(Request("Level")) = 1 And CInt(drv("ID")) = CInt(DsGetPageInfo1.Table2(0).Item("ID")) Then

                With DirectCast(e.Item.Controls(1), LinkButton)
                    .CssClass = "nav2linkon"
                End With
                ' Controls(2) is the literal after the link in the template. The arrow and the
                ' child table are both put in front of its existing text.
                Dim litSub As LiteralControl = DirectCast(e.Item.Controls(2), LiteralControl)
                litSub.Text = "<span class=nav2linkarrow>&nbsp;&nbsp;&gt;</span>" & litSub.Text
                ' The child query keys on the first column of the row by position, while the match
                ' above used the ID column by name.
                iPageID = CInt(drv(0))
                Dim dbcm1 As New SqlCommand
                With dbcm1
                    ' Of the selected columns, only ID and PageName of each child are used below.
                    .CommandText = "Select * from as_Pages where ParentID=@ParentID"
                    .Parameters.Add("@ParentID", SqlDbType.Int).Value = iPageID
                    .CommandType = CommandType.Text
                    .Connection = SqlConn
                    ' Each call closes the connection at its end, so it is reopened once per list
                    ' item.
                    If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                    Dim drPages As SqlDataReader

                    drPages = .ExecuteReader

                    If Not drPages Is Nothing Then
                        Dim sHTMLsub1, sCSSsub1 As String
                        sHTMLsub1 = "<Table border='0' align='right' width='130'>"
                        ' At this level every child link gets nav3linkoff, since none of them is
                        ' the requested page.
                        sCSSsub1 = "nav3linkoff"
                        While drPages.Read
                            ' Each child becomes one table row. The ID goes through CInt and the
                            ' name is HTML-encoded, so a child with ID 41 named A&B renders as a
                            ' link to main.aspx?Level=2&ID=41 with the text A&amp;B. With no
                            ' children the table has no rows.
                            sHTMLsub1 = sHTMLsub1 & vbNewLine & "<TR><TD><a href='main.aspx?Level=2&" & "ID=" & CStr(CInt(drPages("ID"))) & "' class='" & sCSSsub1 & "'>" & Server.HtmlEncode(CStr(drPages("PageName"))) & "</a></TD></TR>"
                        End While
                        ' The reader must be closed before another command runs on this
                        ' connection.
                        drPages.Close()
                        sHTMLsub1 = sHTMLsub1 & vbNewLine & "</Table>"
                        ' The child table goes in front of the arrow, so the item renders as
                        ' table, arrow, then the original text.
                        litSub.Text = sHTMLsub1 & litSub.Text

                    End If
                End With
                ' Only a marked item sets its literal visible. Other items keep whatever
                ' visibility the template gives them.
                litSub.Visible = True

            ElseIf CInt(Request("Level")) = 2 And CInt(drv("ID")) = CInt(Request("ID")) Then
                With DirectCast(e.Item.Controls(1), LinkButton)
                    .CssClass = "nav2linkon"
                End With
                Dim litSub As LiteralControl = DirectCast(e.Item.Controls(2), LiteralControl)
                litSub.Text = "<span class=nav2linkarrow>&nbsp;&nbsp;&gt;</span>" & litSub.Text

                ' Same steps as the Level 1 branch, but the child links carry Level=3, so a click
                ' on one lands in the Level 3 branch below.
                iPageID = CInt(drv(0))
                Dim dbcm2 As New SqlCommand
                With dbcm2
                    .CommandText = "Select * from as_Pages where ParentID=@ParentID"
                    .Parameters.Add("@ParentID", SqlDbType.Int).Value = iPageID
                    .CommandType = CommandType.Text
                    .Connection = SqlConn
                    If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                    Dim drPages As SqlDataReader

                    drPages = .ExecuteReader

                    If Not drPages Is Nothing Then
                        Dim sHTMLsub1, sCSSsub1 As String
                        sHTMLsub1 = "<Table border='0' align='right' width='130'>"
                        sCSSsub1 = "nav3linkoff"
                        While drPages.Read
                            sHTMLsub1 = sHTMLsub1 & vbNewLine & "<TR><TD><a href='main.aspx?Level=3&" & "ID=" & CStr(CInt(drPages("ID"))) & "' class='" & sCSSsub1 & "'>" & Server.HtmlEncode(CStr(drPages("PageName"))) & "</a></TD></TR>"
                        End While
                        drPages.Close()
                        sHTMLsub1 = sHTMLsub1 & vbNewLine & "</Table>"
                        litSub.Text = sHTMLsub1 & litSub.Text

                    End If
                End With
                litSub.Visible = True

            ElseIf CInt(Request("Level")) = 3 Then
                Dim iParentID As Integer
                ' This lookup runs once for every list item, not once per request.
                Dim dbcm3 As New SqlCommand("Select ParentID from as_Pages where ID=@ID", SqlConn)
                ' This uses the raw request ID, without the page-28 fallback in GetPageData, so a
                ' missing ID looks up ID 0.
                dbcm3.Parameters.Add("@ID", SqlDbType.Int).Value = CInt(Request("ID"))
                If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                ' When no row matches, ExecuteScalar returns Nothing, which CInt turns into 0.
                iParentID = CInt(dbcm3.ExecuteScalar)

                ' Only the item whose ID equals the parent of the requested page is marked. For
                ' example, a request for ID 57 whose ParentID is 12 marks item 12 and lists all
                ' children of 12, with page 57 among them.
                If CInt(drv("ID")) = iParentID Then
                    'Selection found. Proccess Node
                    With DirectCast(e.Item.Controls(1), LinkButton)
                        .CssClass = "nav2linkon"
                    End With
                    Dim litSub As LiteralControl = DirectCast(e.Item.Controls(2), LiteralControl)
                    litSub.Text = "<span class=nav2linkarrow>&nbsp;&nbsp;&gt;</span>" & litSub.Text
                    ' The command is reused, and Clear drops the @ID parameter of the scalar query
                    ' so only @ParentID is sent.
                    With dbcm3
                        .CommandText = "Select * from as_Pages where ParentID=@ParentID"
                        .Parameters.Clear()
                        .Parameters.Add("@ParentID", SqlDbType.Int).Value = iParentID
                        .CommandType = CommandType.Text
                        .Connection = SqlConn
                        If SqlConn.State = ConnectionState.Closed Then SqlConn.Open()
                        Dim drPages As SqlDataReader

                        drPages = .ExecuteReader

                        If Not drPages Is Nothing Then
                            Dim sHTMLsub1, sCSSsub1 As String
                            sHTMLsub1 = "<Table border='0' align='right' width='130'>"
                            sCSSsub1 = "nav3linkoff"
                            While drPages.Read
                                ' The class is reset on every row, so only the requested page gets
                                ' nav3linkon and the arrow.
                                If CInt(Request("ID")) = CInt(drPages("ID")) Then sCSSsub1 = "nav3linkon" Else sCSSsub1 = "nav3linkoff"
                                ' Unlike the other levels, the row is closed only after the
                                ' optional arrow is added, so the arrow sits in the same cell as
                                ' the link.
                                sHTMLsub1 = sHTMLsub1 & vbNewLine & "<TR><TD><a href='main.aspx?Level=3&" & "ID=" & CStr(CInt(drPages("ID"))) & "' class='" & sCSSsub1 & "'>" & Server.HtmlEncode(CStr(drPages("PageName"))) & "</a>"
                                If CInt(Request("ID")) = CInt(drPages("ID")) Then
                                    sHTMLsub1 = sHTMLsub1 & "<span class=nav3linkarrow>&nbsp;&nbsp; &gt</span>"
                                End If
                                sHTMLsub1 = sHTMLsub1 & "</TD></TR>"
                            End While
                            drPages.Close()
                            sHTMLsub1 = sHTMLsub1 & vbNewLine & "</Table>"
                            litSub.Text = sHTMLsub1 & litSub.Text
                        End If
                    End With
                    litSub.Visible = True

                End If
            End If

        End If
        ' Runs whether or not a branch opened the connection. The state check makes it do nothing
        ' when the connection is already closed.
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub

    ''' <summary>
    ''' Works like DL_SubPages_ItemCommand but for the SubPageName command, redirecting with
    ''' Level=2. An argument of 41 gives main.aspx?Level=2&amp;ID=41.
    ''' </summary>
    Private Sub DL_LinkPages_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataListCommandEventArgs) Handles DL_LinkPages.ItemCommand
        If e.CommandName = "SubPageName" Then
            Response.Redirect("main.aspx?Level=2&ID=" & CStr(CInt(e.CommandArgument)))
        End If
    End Sub

    Private Sub DL_SubPages_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles DL_SubPages.ItemCreated
        ' The Nothing check below covers items rebuilt from view state, where DataItem is empty.
        Dim drv As DataRowView = DirectCast(e.Item.DataItem, DataRowView)
        ' Level 0 marks the item matching Table1's first row. Level 1 marks the requested item.
        ' Level 2 marks the requested page's parent.
        If Not drv Is Nothing And DsGetPageInfo1.Table1.Rows.Count > 0 Then
            ' drv is known to be non-Nothing here, so reading drv("ID") on this line does not fail
            ' even though And evaluates both sides.
            If CInt(Request("Level")) = 0 And CInt(drv("ID")) = CInt(DsGetPageInfo1.Table1(0).Item("ID")) Then
                With DirectCast(e.Item.Controls(1), LinkButton)
                    .CssClass = "nav1linkon"
                End With
            ElseIf CInt(Request("Level")) = 1 And CInt(drv("ID")) = CInt(Request("ID")) Then
                With DirectCast(e.Item.Controls(1), LinkButton)
                    .CssClass = "nav1linkon"
                End With
            ElseIf CInt(Request("Level")) = 2 Then
                Dim dbcmsub As New SqlCommand
                With dbcmsub
                    ' TOP 1 keeps a single parent even if several rows share the ID. ExecuteScalar
                    ' returns that ParentID, or Nothing when no row matches, which CInt turns into
                    ' 0.
                    .CommandText = "Select top 1 ParentID from as_pages where ID=@ID"
                    .Parameters.Add("@ID", SqlDbType.Int).Value = CInt(Request("ID"))
                    .CommandType = CommandType.Text
                    .Connection = SqlConn

                    If .Connection.State = ConnectionState.Closed Then .Connection.Open()
                End With
                ' The parent lookup runs once per item rather than once per request, and its
                ' result is compared with the ID of each item.
                If CInt(drv("ID")) = CInt(dbcmsub.ExecuteScalar) Then
                    'Selection found. Proccess Node
                    With DirectCast(e.Item.Controls(1), LinkButton)
                        .CssClass = "nav1linkon"
                    End With
                End If
            End If
        End If

        ' This closes the connection after every item, matching the reopen on each call.
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()

    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        ' This closes anything still open when the request ends, including connections left open
        ' by an exception.
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub


    ''' <summary>
    ''' Created with New, so each page instance fills its own data set.
    ''' </summary>
    Protected WithEvents DsGetPageforBinding1 As New System.Data.DataSet

End Class
