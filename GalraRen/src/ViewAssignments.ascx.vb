' Loads a class's assignments into a typed dataset through a stored-procedure data adapter and
' binds them to a pageable, sortable DataGrid. The host page supplies the class through ClassID.
' The first request fills and binds the grid unsorted. Each paging, sorting or selection postback
' refills the dataset and rebinds it with the sort column and direction kept in ViewState.
' Selecting a row shows that assignment's HTML details and, when it has one, an attachment link
' that redirects under contents/Assignments. Paging, sorting and selecting raise
' AssignmentDetailsClicked, and an empty grid hides itself and writes a message into the host
' page's lblBody label.
Option Strict Off
Option Explicit On 

Imports System
Imports System.Configuration
Imports System.Security.Principal
Imports System.Web
Imports System.Web.HttpContext
Imports System.IO
Imports system.Globalization.CultureInfo
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient

'******************************************************************************
'  Use this file to declare events sent back to the caller page
'
'  Include the declaration of the event at your interface declaration section
'       public event YourEventName(<Your parameter declaration>)
'  Raise the event when some occasion occurs.
'       RaiseEvent YourEventName(<Your parameter>)
'
'  Put your code to those event in the caller page
'       Private Sub <user control object name>_YourEventName(<Your Parameter>)Handles <user control object name>.YourEventName
'
'****************************************************************************** 
''' <summary>
''' Lists a class's assignments in a pageable, sortable grid and shows the selected assignment's
''' details and attachment.
''' </summary>
Public MustInherit Class ViewAssignments
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

   
    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daClassAssignments = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.DsClassAssignments1 = New GalraRen.dsClassAssignments
        CType(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'daClassAssignments
        '
        Me.daClassAssignments.MissingSchemaAction = System.Data.MissingSchemaAction.Error
        Me.daClassAssignments.SelectCommand = Me.SqlSelectCommand1
        Me.daClassAssignments.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetClassAssignment", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("AsignID", "AsignID"), New System.Data.Common.DataColumnMapping("ClassPageID", "ClassPageID"), New System.Data.Common.DataColumnMapping("AsignTitle", "AsignTitle"), New System.Data.Common.DataColumnMapping("Subject", "Subject"), New System.Data.Common.DataColumnMapping("StartDate", "StartDate"), New System.Data.Common.DataColumnMapping("EndDate", "EndDate"), New System.Data.Common.DataColumnMapping("SubmitDate", "SubmitDate"), New System.Data.Common.DataColumnMapping("Attachment", "Attachment"), New System.Data.Common.DataColumnMapping("AssignmentHTML", "AssignmentHTML")}), New System.Data.Common.DataTableMapping("Table1", "Table1", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("AsignID", "AsignID"), New System.Data.Common.DataColumnMapping("ClassPageID", "ClassPageID"), New System.Data.Common.DataColumnMapping("AsignTitle", "AsignTitle"), New System.Data.Common.DataColumnMapping("Subject", "Subject"), New System.Data.Common.DataColumnMapping("StartDate", "StartDate"), New System.Data.Common.DataColumnMapping("EndDate", "EndDate"), New System.Data.Common.DataColumnMapping("SubmitDate", "SubmitDate"), New System.Data.Common.DataColumnMapping("Attachment", "Attachment"), New System.Data.Common.DataColumnMapping("AssignmentHTML", "AssignmentHTML")})})
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "[GetClassAssignment]"
        Me.SqlSelectCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlSelectCommand1.Connection = Me.SqlConn
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@AID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ClassID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=Online_galraren;persist security info=False;user id=sa;packet size=4096"
        '
        'DsClassAssignments1
        '
        Me.DsClassAssignments1.DataSetName = "dsClassAssignments"
        Me.DsClassAssignments1.Locale = New System.Globalization.CultureInfo("en-US")
        Me.DsClassAssignments1.Namespace = "http://www.tempuri.org/dsClassAssignments.xsd"
        CType(Me.DsClassAssignments1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region
    ''' <summary>
    ''' Has no arguments, so handlers on the host page must read whatever state they need from the
    ''' control itself.
    ''' </summary>
    Public Event AssignmentDetailsClicked()
    ''' <summary>
    ''' Not kept in ViewState, so it starts at 0 on every request; the host must set ClassID each
    ''' time before the grid handlers query with it.
    ''' </summary>
    Dim _ClassID As Integer = 0

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' Replaces the designer-set connection string with the sConnection app setting, so
        ' configuration decides the database.
        SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
    End Sub
  
    Public Property ClassID() As Integer
        Get
            Return _ClassID
        End Get
        Set(ByVal Value As Integer)
            _ClassID = Value
          
        End Set
    End Property
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If SqlConn.State = ConnectionState.Closed Then
            ' Assigned only while closed, since a SqlConnection's connection string cannot be
            ' changed while it is open.
            SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
        End If
        ' On postback the grid restores its rows from ViewState, so only the first request queries
        ' here; the paging, sorting and selection handlers refetch for themselves.
        If Page.IsPostBack = False Then

            daClassAssignments.SelectCommand.Parameters("@ClassID").Value = _ClassID
            daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
            ' Fill opens and closes a closed connection itself, so the Close checks here and in
            ' Page_Unload only act if the connection was left open elsewhere.
            daClassAssignments.Fill(DsClassAssignments1)
            DG_ClassAssignments.DataSource = New DataView(DsClassAssignments1.Tables("GetClassAssignment"))
            DG_ClassAssignments.DataBind()

        End If
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()

    End Sub

    Private Sub DG_ClassAssignments_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DG_ClassAssignments.PageIndexChanged

        ' The page index must be set before DataBind so the grid renders that page's slice of the
        ' refilled rows.
        DG_ClassAssignments.CurrentPageIndex = e.NewPageIndex
        daClassAssignments.SelectCommand.Parameters("@ClassID").Value = _ClassID
        daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
        daClassAssignments.Fill(DsClassAssignments1)
        ' The sort string is the saved column joined to the saved direction, e.g. "StartDate" & "
        ' DESC " gives "StartDate DESC "; before any sort both are empty, so the rows keep their
        ' source order.
        DG_ClassAssignments.DataSource = New DataView(DsClassAssignments1.Tables("GetClassAssignment"), "", ViewState("SortBy") & ViewState("Direction"), DataViewRowState.CurrentRows)
        DG_ClassAssignments.DataBind()
        RaiseEvent AssignmentDetailsClicked()
    End Sub
  
    ''' <summary>
    ''' A postback starts with an empty dataset, so the rows are fetched again before the sorted
    ''' view is built.
    ''' </summary>
    Private Sub DG_ClassAssignments_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DG_ClassAssignments.SortCommand
        daClassAssignments.SelectCommand.Parameters("@ClassID").Value = _ClassID
        daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
        daClassAssignments.Fill(DsClassAssignments1)
        ViewState("SortBy") = e.SortExpression

        ' The direction toggles on every sort click whichever column was clicked: empty or
        ' anything other than ASC becomes " ASC ", and " ASC " becomes " DESC ". Clicking Subject
        ' and then StartDate therefore sorts StartDate descending.
        If CStr(ViewState("Direction")) = "" Then
            ViewState("Direction") = " ASC "
        Else
            If CStr(ViewState("Direction")).Trim = "ASC" Then
                ViewState("Direction") = " DESC "
            Else
                ViewState("Direction") = " ASC "
            End If
        End If

        DG_ClassAssignments.DataSource = New DataView(DsClassAssignments1.Tables("GetClassAssignment"), "", e.SortExpression & ViewState("Direction"), DataViewRowState.CurrentRows)
        DG_ClassAssignments.DataBind()
        RaiseEvent AssignmentDetailsClicked()
    End Sub

    Private Sub DG_ClassAssignments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_ClassAssignments.SelectedIndexChanged
    End Sub

    Private Sub DG_ClassAssignments_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles DG_ClassAssignments.ItemCommand
        If e.CommandName = "SelectAssignment" Then
            ' Set before rebinding so the grid renders the clicked row as selected.
            DG_ClassAssignments.SelectedIndex = e.Item.ItemIndex

            daClassAssignments.SelectCommand.Parameters("@ClassID").Value = _ClassID
            daClassAssignments.SelectCommand.Parameters("@AID").Value = 0
            daClassAssignments.Fill(DsClassAssignments1)
            ' Rebinds with the saved sort so the rows stay in the order the user saw when
            ' clicking.
            DG_ClassAssignments.DataSource = New DataView(DsClassAssignments1.Tables("GetClassAssignment"), "", ViewState("SortBy") & ViewState("Direction"), DataViewRowState.CurrentRows)
            DG_ClassAssignments.DataBind()

            Dim z As DataRow
            ' Finds the row by the table's primary key using the button's CommandArgument, not by
            ' grid position; if nothing is found, the detail panel is left as it was.
            z = DsClassAssignments1.Tables("GetClassAssignment").Rows.Find(e.CommandArgument)
            If Not z Is Nothing Then
                pnlDetail.Visible = True
                Dim sAttachment As String = z.Item("Attachment").ToString
                If sAttachment.Trim.Length > 0 Then
                    lnkAttachment.CommandArgument = sAttachment
                    imgbtnAttachement.CommandArgument = sAttachment
                    ' Strips every "_" followed by the assignment ID for display only, e.g.
                    ' "essay_42.doc" with ID 42 shows as "essay.doc". The CommandArguments keep
                    ' the stored name for the redirect.
                    sAttachment = sAttachment.Replace("_" & z.Item("AsignID").ToString, "")
                    lnkAttachment.Text = sAttachment
                    pnlAttachment.Visible = True
                Else
                    pnlAttachment.Visible = False
                End If
                ' Label.Text is rendered as-is, so the stored HTML is output as markup.
                lblDetails.Text = z("AssignmentHTML").ToString
            End If

            RaiseEvent AssignmentDetailsClicked()
        End If
    End Sub

    Private Sub DG_ClassAssignments_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_ClassAssignments.PreRender
        ' Runs at PreRender, after whichever handler bound last; Items counts only the rows on the
        ' current page.
        If DG_ClassAssignments.Items.Count = 0 Then
            DG_ClassAssignments.Visible = False
            Dim lblBody As System.Web.UI.WebControls.Label
            ' Depends on the hosting page having a Label with ID lblBody.
            lblBody = CType(Me.Parent.Page.FindControl("lblBody"), System.Web.UI.WebControls.Label)
            lblBody.Visible = True
            lblBody.Text = "No Assignments have been created for this class yet!"
        Else
            ' Hides the pager when all rows fit on a single page.
            If DG_ClassAssignments.PageCount <= 1 Then
                DG_ClassAssignments.PagerStyle.Visible = False
            End If
        End If
    End Sub

    Private Sub lnkAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachment.Click
        ' Passing True ends the response right after the redirect, so nothing later in this
        ' request runs. The path is relative to the current URL.
        Response.Redirect("contents/Assignments/" & lnkAttachment.CommandArgument, True)
    End Sub

    Private Sub imgbtnAttachement_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnAttachement.Click
        ' Reads the link button's CommandArgument, which holds the same stored file name and
        ' survives postbacks in that control's ViewState.
        Response.Redirect("contents/Assignments/" & lnkAttachment.CommandArgument, True)
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub

    Protected WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents DsClassAssignments1 As GalraRen.dsClassAssignments
    Protected WithEvents DG_ClassAssignments As System.Web.UI.WebControls.DataGrid
    Protected WithEvents imgbtnAttachement As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachment As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblDetails As System.Web.UI.WebControls.Label
    Protected WithEvents pnlDetail As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlAttachment As System.Web.UI.WebControls.Panel
    Protected WithEvents daClassAssignments As System.Data.SqlClient.SqlDataAdapter
End Class
