' Searches the as_Pages table for the words typed into txtSearchText and binds the matching pages
' to DL_SiteSearch. On every load, Search builds an in-memory "Pages" table keyed by ID and then
' calls SearchMainPages once per searched column. Each call adds only pages not already in that
' table, so the first column that matches a page supplies its snippet. SearchMainPages opens and
' closes the shared conn around each query, and Page_Unload closes it if it is still open.
Option Compare Text
Option Explicit On
Option Strict On
Imports System.Data.SqlClient

Public Class SiteSearch
    Inherits System.Web.UI.Page

    Protected WithEvents lblPageHeading As System.Web.UI.WebControls.Label
    Protected WithEvents btnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents RBL_SearchType As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents imgTop As System.Web.UI.WebControls.Image
    Protected WithEvents txtSearchText As System.Web.UI.WebControls.TextBox
    Protected WithEvents DL_SiteSearch As System.Web.UI.WebControls.DataList

    ''' <summary>
    ''' Shared by SearchMainPages and GetPageLevel; the connection string comes from the
    ''' "sConnection" app setting.
    ''' </summary>
    Dim conn As New SqlConnection(Configuration.ConfigurationSettings.AppSettings("sConnection"))
    ''' <summary>
    ''' Holds the "Pages" table that Search creates and each SearchMainPages call fills during the
    ''' current request.
    ''' </summary>
    Dim ds As New DataSet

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any runtime error inside Search is skipped, so a failed query leaves the list with
        ' whatever rows were already added.
        On Error Resume Next
        Search()
    End Sub

    Private Sub Search()
        On Error Resume Next
        ' Blank or whitespace-only text returns before the table is created or the list is bound.
        If Trim(Me.txtSearchText.Text) = String.Empty Then
            Exit Sub
        End If
        Dim sColumn As Data.DataColumn
        Dim MyTab As DataTable
        With ds
            MyTab = .Tables.Add("Pages")
            With MyTab
                Dim pk(0) As Data.DataColumn
                ' ID is the primary key so Rows.Contains in SearchMainPages can spot a page
                ' already matched through an earlier column.
                pk(0) = .Columns.Add("ID", System.Type.GetType("System.Int32", True, True))

                MyTab.PrimaryKey = pk
                sColumn = .Columns.Add("PageName", System.Type.GetType("System.String", True, True))
                sColumn.MaxLength = 255
                sColumn = .Columns.Add("DisplayText", System.Type.GetType("System.String", True, True))
                sColumn.MaxLength = 2048
                sColumn = .Columns.Add("PageLink", System.Type.GetType("System.String", True, True))
                sColumn.MaxLength = 255
            End With
        End With

        ' Order matters: a page that matches in PageName and also in Body is shown with its
        ' PageName snippet.
        SearchMainPages("PageName")
        SearchMainPages("Body")
        SearchMainPages("BodyHeading")
        SearchMainPages("RightPicDesc")

        With Me.DL_SiteSearch
            .DataSource = ds
            .DataMember = "Pages"
            .DataKeyField = "ID"

            .DataBind()
        End With

    End Sub

    Private Sub SearchMainPages(ByVal sColumn As String)
        On Error Resume Next
        Dim myCommand As SqlCommand
        Dim sItem As String
        Dim SOp As String = " Or "
        ' "All" requires every word to be present (And); any other choice accepts a page
        ' containing any one word (Or).
        If Trim(Me.RBL_SearchType.SelectedItem.Value) = "All" Then
            SOp = " And "
        End If
        Dim MyArray() As String
        ' Splitting on single spaces turns doubled spaces into empty items; these get no SQL
        ' clause but still advance iParam, so @pN always matches MyArray(N). For "red  fox", the
        ' clauses use @p0 and @p2, and all three parameters are added below.
        MyArray = Split(Me.txtSearchText.Text, " ")

        Dim sWhere As String = ""
        Dim sSelect As String = ""
        Dim iParam As Integer = 0
        For Each sItem In MyArray
            If sItem.Length > 0 Then
                ' CharIndex gives the 1-based position of the word, or 0 when it is absent; the
                ' words travel as parameters, while the column name is joined into the text.
                sWhere &= " CharIndex(@p" & CStr(iParam) & "," & sColumn & ") > 0 " & SOp
                ' One position per word; these become reader fields 3 onward.
                sSelect &= " CharIndex(@p" & CStr(iParam) & "," & sColumn & ") ,"
            End If
            iParam += 1
        Next
        sWhere = Trim(sWhere)
        sSelect = Trim(sSelect)

        ' After Trim, the last clause ends with the bare operator, which is cut off here.
        If Trim(SOp) = "Or" Then
            If Right(sWhere, 2) = "Or" Then
                sWhere = sWhere.Substring(0, sWhere.Length - 2)
            End If
        Else
            If Right(sWhere, 3) = "And" Then
                sWhere = sWhere.Substring(0, sWhere.Length - 3)
            End If
        End If
        If Right(sSelect, 1) = "," Then
            sSelect = sSelect.Substring(0, sSelect.Length - 1)
        End If
        myCommand = New SqlCommand

        With myCommand
            .CommandText = "Select ID,PageName," & sColumn & " , " & sSelect & "  from as_Pages where " & sWhere
            .CommandType = CommandType.Text
            .Connection = conn
            For iParam = 0 To MyArray.Length - 1
                .Parameters.Add(New SqlParameter("@p" & CStr(iParam), MyArray(iParam)))
            Next
        End With

        If Me.conn.State = ConnectionState.Closed Then
            conn.Open()
        End If

        Dim dr As SqlDataReader
        dr = myCommand.ExecuteReader
        If dr Is Nothing Then
            Exit Sub
        End If

        Dim newRow(3) As Object
        Dim intStartSearch As Integer = 0
        Dim iStartText As Integer = 0
        Dim iFullText As Integer = 0
        Dim iLengthText As Integer = 0
        Dim iFullLength As Integer = 0
        Dim addDots As Integer = 1
        Dim PageText As String

        While dr.Read
            If Not ds.Tables("Pages").Rows.Contains(dr("ID")) Then
                Array.Clear(newRow, 0, 4)
                intStartSearch = 0
                iStartText = 0
                iFullText = 0
                iLengthText = 0
                iFullLength = 0

                addDots = 1
                ' Fields 0 to 2 are ID, PageName and the searched column, so the scan starts at 3
                ' and keeps the first nonzero position, made 0-based. For positions 0 and 150,
                ' iStartText is 149.
                For intStartSearch = 3 To dr.FieldCount - 1
                    iStartText = CInt(dr(intStartSearch)) - 1
                    If iStartText <> -1 Then
                        Exit For
                    End If
                Next

                ' No word position found means the snippet starts at the beginning of the text.
                If iStartText = -1 Then
                    iStartText = 0
                End If

                ' Snippets are drawn from at most the first 2000 characters.
                PageText = Left(CStr(dr(sColumn)), 2000)
                ' The snippet starts 60 characters before the match; 149 gives 89, while anything
                ' under 60 gives 0.
                If (iStartText - 60) < 0 Then
                    iFullText = 0
                Else
                    iFullText = iStartText - 60
                End If
                iLengthText = PageText.Length
                ' A match near the start keeps the whole truncated text, and "..." is appended
                ' only when the source was longer than 2000 characters.
                If iFullText = 0 Then
                    PageText = Left(PageText, iLengthText)
                    If Len(CStr(dr(sColumn))) > iLengthText Then
                        addDots = 0
                    End If
                ElseIf iFullText <> 0 Then

                    iFullLength = PageText.Length
                    ' Cuts at iFullText, drops the partial word up to the first space, and marks
                    ' the cut with a leading "...".
                    PageText = PageText.Substring(iFullText, iFullLength - iFullText)
                    PageText = PageText.Substring(PageText.IndexOf(" "c))
                    PageText = "..." & PageText
                End If
                If addDots = 0 Then
                    PageText = PageText & "..."
                End If

                newRow(0) = dr("ID")
                newRow(1) = dr("PageName")
                ' Only the first search word is bolded; both sides are HTML-encoded first, so the
                ' added tags are not escaped.
                Dim sFirstWord As String = Server.HtmlEncode(Trim(MyArray(0)))
                newRow(2) = Replace(Server.HtmlEncode(PageText), sFirstWord, "<B>" & sFirstWord & "</B>")
                newRow(3) = "main.aspx"
                ds.Tables("Pages").Rows.Add(newRow)
            End If
        End While
        ' Closing the connection here means the next SearchMainPages call opens it again.
        dr.Close()
        myCommand = Nothing
        If Me.conn.State = ConnectionState.Open Then
            conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Follows ParentID upward with up to three lookups and returns 0 when the page has no parent,
    ''' 1 when its parent has none, and otherwise 2 or the function's default of 0, depending on the
    ''' last lookup.
    ''' </summary>
    Private Function GetPageLevel(ByVal PageID As Integer) As Integer
        On Error Resume Next

        Dim myCommand As New SqlCommand("select ParentID from as_Pages where ID=" & PageID, conn)
        If Me.conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Dim ParentID As Integer
        ParentID = CInt(myCommand.ExecuteScalar)
        If ParentID <> 0 Then
            myCommand.CommandText = "select ParentID from as_Pages where ID=" & ParentID
            ParentID = CInt(myCommand.ExecuteScalar)
        Else
            Return 0
        End If
        If ParentID <> 0 Then
            myCommand.CommandText = "select @PID=ParentID from as_Pages where ID=" & ParentID
            ParentID = CInt(myCommand.ExecuteScalar)
        Else
            Return 1
        End If
        If ParentID <> 0 Then
            GetPageLevel = 2
        Else
        End If

    End Function

    ''' <summary>
    ''' The search already runs in Page_Load, so the postback from this button is enough to trigger
    ''' it.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
    End Sub

    ''' <summary>
    ''' Closes the connection if a skipped error left it open.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If conn.State = ConnectionState.Open Then
            conn.Close()
        End If
    End Sub
End Class
