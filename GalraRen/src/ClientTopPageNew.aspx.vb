''' <summary>
''' Header control that swaps its login link and hides several cells when the requested page belongs
''' to the church section.
''' </summary>
Public Class ClientTopPageNew
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents ECRoomImgTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents ECRoomTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents WBulletinImgTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents WBulletinTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents AlumniImgTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents AlumniTD As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents smslogin As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents Conn As New SqlClient.SqlConnection(connectionString:=System.Configuration.ConfigurationSettings.AppSettings("sConnection"))

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim com As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim PID As Integer = -1
        Dim tmpID As Integer = 1
        If (Conn.State = ConnectionState.Closed) Then
            Conn.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("sConnection")
        End If

        ' Without an id parameter nothing here changes, and the markup's defaults are shown.
        If Not Request.Params("id") Is Nothing Then
            Try
                PID = CInt(Request.Params("id").ToString)
            Catch ex As InvalidCastException
                Exit Sub
            Catch ex As OverflowException
                Exit Sub
            End Try

            ' Walks up the page tree from the requested ID while the parent is above 1. Example:
            ' page 120 with parent 28, whose parent is 1, ends with PID = 28.
            While tmpID > 0
                Try
                    With com
                        .CommandText = "select top 1 ParentID from as_Pages where ID = " & PID
                        .CommandType = CommandType.Text
                        If (Conn.State = ConnectionState.Closed) Then
                            Conn.Open()
                        End If
                        .Connection = Conn
                        dr = .ExecuteReader
                    End With

                    If dr.HasRows Then
                        While dr.Read
                            tmpID = dr("ParentID")
                            Exit While
                        End While
                    Else
                        ' An ID with no row ends the walk, leaving PID at the last ID found.
                        tmpID = -1
                    End If
                Finally
                    If Not dr Is Nothing Then
                        dr.Close()
                    End If

                    ' Closed before the next pass because Conn can serve only one open reader at a
                    ' time.
                    If Conn.State = ConnectionState.Open Then
                        Conn.Close()
                    End If
                End Try

                'parent IDs > 1 are the child pages in the sub-menus or sections
                If tmpID > 1 Then
                    PID = tmpID
                Else
                    Exit While
                End If
            End While

            ' PID now holds the top-level ancestor. Any value other than 28 keeps the cells
            ' visible and gets the SMS login link.
            If PID = 28 Then ' church id
                smslogin.InnerHtml = "WEEKLY&nbsp;BULLETIN"
                smslogin.HRef = "http://www.thecatholicdirectory.com/directory.cfm?fuseaction=display_site_info&siteid=58620"
                ECRoomImgTD.Style.Add("display", "none;")
                ECRoomTD.Style.Add("display", "none;")
                WBulletinImgTD.Style.Add("display", "none;")
                WBulletinTD.Style.Add("display", "none;")
                AlumniImgTD.Style.Add("display", "none;")
                AlumniTD.Style.Add("display", "none;")
            Else
                smslogin.InnerHtml = "SMS&nbsp;LOGIN"
                smslogin.HRef = "http://parish-sms.example"
            End If


        End If
    End Sub

End Class
