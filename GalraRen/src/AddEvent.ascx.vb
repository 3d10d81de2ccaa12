' Saves an event message for one page through the InsEvents stored procedure. The host must set
' PageID and EventDate before the Save button is clicked. Page_Init builds the adapter and its
' commands, and Page_Load swaps in the configured connection string. btnSave_Click checks the
' text, runs the insert, clears the box and raises EventAdded so the host can react.
Imports System.Configuration

Public Class AddEvent
    Inherits System.Web.UI.UserControl

    Protected WithEvents txtEventMsg As System.Web.UI.WebControls.TextBox
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents daEvents As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents cmdGetEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents cmdInsEvent As System.Data.SqlClient.SqlCommand
    Protected WithEvents lblErrorMsg As System.Web.UI.WebControls.Label
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.daEvents = New System.Data.SqlClient.SqlDataAdapter
        Me.cmdInsEvent = New System.Data.SqlClient.SqlCommand
        Me.SqlConn = New System.Data.SqlClient.SqlConnection
        Me.cmdGetEvent = New System.Data.SqlClient.SqlCommand
        '
        'daEvents
        '
        Me.daEvents.InsertCommand = Me.cmdInsEvent
        Me.daEvents.SelectCommand = Me.cmdGetEvent
        Me.daEvents.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "GetEvents", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("EventID", "EventID"), New System.Data.Common.DataColumnMapping("PageID", "PageID"), New System.Data.Common.DataColumnMapping("EventDate", "EventDate"), New System.Data.Common.DataColumnMapping("Details", "Details")})})
        '
        'cmdInsEvent
        '
        Me.cmdInsEvent.CommandText = "[InsEvents]"
        Me.cmdInsEvent.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdInsEvent.Connection = Me.SqlConn
        Me.cmdInsEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, 10, 0, "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, 10, 0, "PageID", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdInsEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@EventDate", System.Data.SqlDbType.DateTime, 8, "EventDate"))
        Me.cmdInsEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Details", System.Data.SqlDbType.VarChar, 7168, "Details"))
        '
        'SqlConn
        '
        Me.SqlConn.ConnectionString = "data source=dbhost.example;initial catalog=Online_galraren;persist security info=False;" & _
        "user id=sa;workstation id=dbhost.example;packet size=4096"
        '
        'cmdGetEvent
        '
        Me.cmdGetEvent.CommandText = "[GetEvents]"
        Me.cmdGetEvent.CommandType = System.Data.CommandType.StoredProcedure
        Me.cmdGetEvent.Connection = Me.SqlConn
        Me.cmdGetEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, 10, 0, "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@PageID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, 10, 0, "", System.Data.DataRowVersion.Current, Nothing))
        Me.cmdGetEvent.Parameters.Add(New System.Data.SqlClient.SqlParameter("@EventDate", System.Data.SqlDbType.DateTime, 8))

    End Sub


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

    Private _EventDate As Date
    Public Property EventDate() As Date
        Get
            Return _EventDate
        End Get
        Set(ByVal Value As Date)
            _EventDate = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The string is only replaced while the connection is closed, because an open
        ' SqlConnection will not accept a new ConnectionString; the value from sConnection
        ' overrides the one set in InitializeComponent.
        If SqlConn.State = ConnectionState.Closed Then
            SqlConn.ConnectionString = ConfigurationSettings.AppSettings("sConnection")
        End If

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Empty or whitespace-only text is rejected; the startup script then focuses the save
        ' button, whose client id is built from this control's ID followed by "_btnSave".
        If Trim(Me.txtEventMsg.Text) = "" Or Trim(txtEventMsg.Text) = "" Then
            lblErrorMsg.Text = "New event message cannot be left empty !"
            lblErrorMsg.Visible = True
            Dim oJavascriptText As String
            oJavascriptText = "<script type=" & Chr(34) & "text/javascript" & Chr(34) & " language=" & Chr(34) & "javascript" & Chr(34) & ">"
            oJavascriptText = oJavascriptText & "document.getElementById(" & Chr(34) & ID.ToString & "_btnSave" & Chr(34) & ").focus();"
            oJavascriptText = oJavascriptText & "</script>"
            Page.RegisterStartupScript("FocusManager", oJavascriptText)
        Else
            With daEvents.InsertCommand
                .Parameters("@PageID").Value = _PageID
                .Parameters("@Details").Value = Trim(txtEventMsg.Text)
                .Parameters("@EventDate").Value = _EventDate
                ' Finally closes the connection even if the insert throws; the exception then
                ' propagates, so the text is not cleared and EventAdded is not raised.
                If .Connection.State = ConnectionState.Closed Then .Connection.Open()
                Try
                    .ExecuteNonQuery()
                Finally
                    .Connection.Close()
                End Try
            End With
            txtEventMsg.Text = ""
            lblErrorMsg.Visible = False
            RaiseEvent EventAdded()
        End If

    End Sub

    ''' <summary>
    ''' Raised only after ExecuteNonQuery returns without an exception.
    ''' </summary>
    Public Event EventAdded()

End Class
