' Shows one alumni census record read-only, loading the row from the as_AlumniForm table into
' labels when the page loads. The hosting page sets AlumniID, and Page_Load then uses it to query
' the database and fill the labels inside pnlViewCensus. If no row matches, an error message
' appears instead of the panel. AlumniID must be set before the control's Load event fires,
' because Page_Load reads the field only once.
Option Explicit On
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Configuration

''' <summary>
''' Marked MustInherit, so ASP.NET creates the control from a class built from its markup, which
''' derives from this one.
''' </summary>
Public MustInherit Class AlumniView
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' lblError and pnlViewCensus swap roles: when no record is found, lblError is shown and the
    ''' panel is hidden.
    ''' </summary>
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents pnlViewCensus As System.Web.UI.WebControls.Panel
    Protected WithEvents lblLName As System.Web.UI.WebControls.Label
    Protected WithEvents lblMaidenName As System.Web.UI.WebControls.Label
    Protected WithEvents lblYrGraduate As System.Web.UI.WebControls.Label
    Protected WithEvents lblComments As System.Web.UI.WebControls.Label
    Protected WithEvents lblFName As System.Web.UI.WebControls.Label
    Protected WithEvents lblPhone As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmail As System.Web.UI.WebControls.Label
    Protected WithEvents lblPAddress1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblPCity As System.Web.UI.WebControls.Label
    Protected WithEvents lblPState As System.Web.UI.WebControls.Label
    Protected WithEvents lblPCountry As System.Web.UI.WebControls.Label
    Protected WithEvents lblPAddress2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblCCity As System.Web.UI.WebControls.Label
    Protected WithEvents lblCState As System.Web.UI.WebControls.Label
    Protected WithEvents lblCCountry As System.Web.UI.WebControls.Label
    Protected WithEvents lblCAddress1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblCAddress2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblPZipcode As System.Web.UI.WebControls.Label
    Protected WithEvents lblCZipcode As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holds the record key; it stays 0 until a caller sets AlumniID, and 0 means nothing is
    ''' loaded.
    ''' </summary>
    Dim _AlumniID As Integer

    Public Property AlumniID() As Integer
        Get
            Return _AlumniID
        End Get
        Set(ByVal Value As Integer)
            _AlumniID = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With this in place, a statement that throws is skipped and the next one runs. For
        ' example, a DBNull column that fails to convert to a String leaves that label with its
        ' markup text, and the remaining labels are still filled.
        On Error Resume Next
        Dim sConnection As String
        Dim oRead As SqlDataReader
        Dim oConnection As SqlConnection
        Dim oCmd As New SqlCommand
        ' An ID of 0 skips all database work, so the labels keep whatever the markup gives them.
        If Not _AlumniID = 0 Then
            ' The connection string comes from the appSettings key "sConnection" in the
            ' application configuration.
            sConnection = ConfigurationSettings.AppSettings("sConnection")
            With oCmd
                ' The integer ID is appended straight into the SQL text, so ID 42 yields "Select *
                ' from as_AlumniForm where ID=42".
                .CommandText = "Select * from as_AlumniForm where ID=" & _AlumniID
                oConnection = New SqlConnection(sConnection)
                .Connection = oConnection
                .CommandType = CommandType.Text

                If oConnection.State = ConnectionState.Closed Then oConnection.Open()
                oRead = .ExecuteReader()

                ' Only the first returned row is used; if there is none, the error message is
                ' shown, the panel is hidden and the connection is closed before the early exit.
                If Not oRead.Read Then
                    lblError.Text = "<BR><p align=center><span class=maintitle2><b>No alumni record data found !</b></span></p><BR>"
                    lblError.Visible = True
                    pnlViewCensus.Visible = False
                    If oConnection.State = ConnectionState.Open Then oConnection.Close()
                    Exit Sub
                Else
                    lblLName.Text = Server.HtmlEncode(oRead.Item("LastName"))
                    lblFName.Text = Server.HtmlEncode(oRead.Item("FirstName"))
                    lblMaidenName.Text = Server.HtmlEncode(oRead.Item("MaidenName"))
                    lblYrGraduate.Text = Server.HtmlEncode(oRead.Item("YearGraduated"))
                    lblPAddress1.Text = Server.HtmlEncode(oRead.Item("PermAddress1"))
                    lblPAddress2.Text = Server.HtmlEncode(oRead.Item("PermAddress2"))
                    lblPCity.Text = Server.HtmlEncode(oRead.Item("PermCity"))
                    lblPState.Text = Server.HtmlEncode(oRead.Item("PermState"))
                    lblPZipcode.Text = Server.HtmlEncode(oRead.Item("PermZipcode"))
                    lblPCountry.Text = Server.HtmlEncode(oRead.Item("PermCountry"))
                    lblCAddress1.Text = Server.HtmlEncode(oRead.Item("CurrentAddress1"))
                    lblCAddress2.Text = Server.HtmlEncode(oRead.Item("CurrentAddress2"))
                    lblCCity.Text = Server.HtmlEncode(oRead.Item("CurrentCity"))
                    lblCState.Text = Server.HtmlEncode(oRead.Item("CurrentState"))
                    lblCZipcode.Text = Server.HtmlEncode(oRead.Item("CurrentZipcode"))
                    lblCCountry.Text = Server.HtmlEncode(oRead.Item("CurrentCountry"))
                    ' Builds the phone number from two columns and encodes the result, so PhoneExt
                    ' "555" and PhoneNo "1234567" give "(555) 1234567".
                    lblPhone.Text = Server.HtmlEncode("(" & CStr(oRead.Item("PhoneExt")) & ") " & CStr(oRead.Item("PhoneNo")))
                    lblEmail.Text = Server.HtmlEncode(oRead.Item("Email"))
                    lblComments.Text = Server.HtmlEncode(oRead.Item("Comments"))
                End If
            End With
            ' Closes the connection on the success path; the no-row branch already closed it
            ' before exiting.
            If oConnection.State = ConnectionState.Open Then oConnection.Close()
        Else
            Exit Sub
        End If

    End Sub

End Class
