''' <summary>
''' A user control that adds a contact entry, made of a heading and an information text, to the page
''' whose number the host puts in PageID. InitializeComponent builds the adapter and its commands,
''' and Page_Load then points the shared connection at the sConnection app setting. On save, a blank
''' field shows an error and moves focus back to the button. Otherwise the InsRelContacts procedure
''' runs, the inputs are cleared and ContactAdded is raised so the host can react.
''' </summary>
Public Class AddRelatedContact
    Inherits System.Web.UI.UserControl
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents txtHeading As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInfo As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdPC_Select As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdPC_Update As System.Data.SqlClient.SqlCommand
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents lblErrorMsg As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daPageContacts = New System.Data.SqlClient.SqlDataAdapter()
        Me.cmdPC_Update = New System.Data.SqlClient.SqlCommand()
        Me.SqlConn = New System.Data.SqlClient.SqlConnection()
        Me.cmdPC_Select = New System.Data.SqlClient.SqlCommand()
        '
        'daPageContacts
        '
        Me.daPageContacts.InsertCommand = Me.cmdPC_Update
        Me.daPageContacts.SelectCommand = Me.cmdPC_Select
        Me.daPageContacts.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetRelContacts", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ID", "ID"), New System.Data.Common.DataColumnMapping("Page_ID", "Page_ID"), New System.Data.Common.DataColumnMapping("Heading", "Heading"), New System.Data.Common.DataColumnMapping("InfoText", "InfoText")})})
        '
        'cmdPC_Update
        '
        Me.cmdPC_Update.CommandText = "[InsRelContacts]"
        Me.cmdPC_Update.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdPC_Update.Connection = Me.SqlConn
        Me.cmdPC_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdPC_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "Page_ID", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdPC_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Heading", System.Data.SqlDbType.NVarChar, 255, "Heading"))
        Me.cmdPC_Update.Parameters.Add(New System.Data.SqlClient.SqlParameter("@InfoText", System.Data.SqlDbType.NVarChar, 255, "InfoText"))
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=localhost;initial catalog=galraren;persist security info=False;user " & _
        "id=sa;workstation id=DEVHOST;packet size=4096"
        '
        'cmdPC_Select
        '
        Me.cmdPC_Select.CommandText = "[GetRelContacts]"
        Me.cmdPC_Select.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdPC_Select.Connection = Me.SqlConn
        Me.cmdPC_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdPC_Select.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))

    End Sub
    Protected WithEvents daPageContacts As System.Data.SqlClient.SqlDataAdapter

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private _PageID As Integer
    Public Property PageID() As Integer
        Get
            Return _PageID
        End Get
        Set(ByVal Value As Integer)
            _PageID = Value

        End Set
    End Property


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ConnectString As String
        ' Runs after Page_Init, so this value replaces the designer's connection string before the
        ' click handler opens the connection.
        ConnectString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        SqlConn.ConnectionString = ConnectString
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Both inputs are trimmed first, so text made only of spaces counts as empty and blocks
        ' the save.
        If (Trim(txtHeading.Text) = "" Or Trim(txtInfo.Text) = "") Then
            lblErrorMsg.Text = "Contact heading or contact information cannot be left empty !"
            lblErrorMsg.Visible = True
            ' Focus only works if the button's client id is this control's ID followed by
            ' _btnSave.
            Dim focusScript As String = "<script type=""text/javascript"" language=""javascript"">" & _
                   "document.getElementById(""" + Me.ID.ToString + "_btnSave" + """).focus();" & _
                   "<" + "/script>"
            Page.RegisterStartupScript("FocusManager", focusScript)
        Else
            With daPageContacts.InsertCommand
                .Parameters("@PageID").Value = _PageID
                .Parameters("@Heading").Value = Trim(txtHeading.Text)
                .Parameters("@InfoText").Value = Trim(txtInfo.Text)
                ' Opens only when closed, so an already open connection is reused.
                If .Connection.State = ConnectionState.Closed Then
                    .Connection.Open()
                End If
                .ExecuteNonQuery()
            End With

            txtHeading.Text = ""
            txtInfo.Text = ""
            lblErrorMsg.Text = ""
            lblErrorMsg.Visible = False

            ' Reached only after ExecuteNonQuery succeeds, because an exception from the insert
            ' skips the clearing and the event.
            RaiseEvent ContactAdded()
        End If

        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()

    End Sub

    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If SqlConn.State = ConnectionState.Open Then SqlConn.Close()
    End Sub

    Public Event ContactAdded()
End Class
