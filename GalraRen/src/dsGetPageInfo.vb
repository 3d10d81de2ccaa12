Option Strict Off
Option Explicit On

'''<summary>
'''Navigation data of a content page: the GetPageFullInfo procedure returns twelve result sets,
'''which land in GetPageFullInfo and Table1 to Table11 in that order. Table1 and Table2 are typed,
'''because the content page reads them through properties.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Diagnostics.DebuggerStepThrough(),  _
 Global.System.ComponentModel.ToolboxItem(true)>  _
Public Class dsGetPageInfo
    Inherits Global.System.Data.DataSet
    
    Private tableTable1 As Table1DataTable
    
    Private tableTable2 As Table2DataTable
    
    Public Sub New()
        MyBase.New
        Me.InitClass
    End Sub
    
    ''' <summary>
    ''' Binary deserialization entry point. The typed tables are rebuilt from the stored schema
    ''' before the row data is read; without a schema, the fixed layout from InitClass is used.
    ''' </summary>
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Not (strSchema) Is Nothing) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            ' Only Table1 and Table2 need their typed classes; the rest come over as they are.
            If (Not (ds.Tables("Table1")) Is Nothing) Then
                Me.Tables.Add(New Table1DataTable(ds.Tables("Table1")))
            End If
            If (Not (ds.Tables("Table2")) Is Nothing) Then
                Me.Tables.Add(New Table2DataTable(ds.Tables("Table2")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.InitClass
        End If
        Me.GetSerializationData(info, context)
    End Sub
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Table1() As Table1DataTable
        Get
            Return Me.tableTable1
        End Get
    End Property
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Table2() As Table2DataTable
        Get
            Return Me.tableTable2
        End Get
    End Property
    
    ''' <summary>
    ''' The base clone builds the typed tables through CreateInstance; InitVars then points the
    ''' cached fields at the clone's own tables.
    ''' </summary>
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As dsGetPageInfo = CType(MyBase.Clone,dsGetPageInfo)
        cln.InitVars
        Return cln
    End Function
    
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    Friend Sub InitVars()
        Me.tableTable1 = CType(Me.Tables("Table1"),Table1DataTable)
        Me.tableTable2 = CType(Me.Tables("Table2"),Table2DataTable)
    End Sub
    
    ''' <summary>
    ''' The tables are added in result-set order, which is also the order of the adapter's
    ''' mappings ("Table" to GetPageFullInfo, "Table1" to Table1, and so on). Table3, Table7 and
    ''' Table11 hold related links; all the others hold page records.
    ''' </summary>
    Private Sub InitClass()
        Me.DataSetName = "dsGetPageInfo"
        Me.Prefix = ""
        Me.Namespace = "http://www.tempuri.org/dsGetPageInfo.xsd"
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        Me.CaseSensitive = false
        Me.EnforceConstraints = true
        Me.Tables.Add(NewPageTable("GetPageFullInfo"))
        Me.tableTable1 = New Table1DataTable()
        Me.Tables.Add(Me.tableTable1)
        Me.tableTable2 = New Table2DataTable()
        Me.Tables.Add(Me.tableTable2)
        Me.Tables.Add(NewLinkTable("Table3"))
        Me.Tables.Add(NewPageTable("Table4"))
        Me.Tables.Add(NewPageTable("Table5"))
        Me.Tables.Add(NewPageTable("Table6"))
        Me.Tables.Add(NewLinkTable("Table7"))
        Me.Tables.Add(NewPageTable("Table8"))
        Me.Tables.Add(NewPageTable("Table9"))
        Me.Tables.Add(NewPageTable("Table10"))
        Me.Tables.Add(NewLinkTable("Table11"))
    End Sub
    
    ''' <summary>
    ''' The page-record columns of every page result set, in the procedure's order.
    ''' </summary>
    Friend Shared Sub AddPageColumns(ByVal table As Global.System.Data.DataTable)
        table.Columns.Add(New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("PageName", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Body", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("BodyHeading", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("TopPicture", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("RightPicture", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("ParentID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
    End Sub
    
    Private Shared Function NewPageTable(ByVal name As String) As Global.System.Data.DataTable
        Dim table As Global.System.Data.DataTable = New Global.System.Data.DataTable(name)
        AddPageColumns(table)
        Return table
    End Function
    
    ''' <summary>
    ''' The related-link columns (as in cmdCL_Select), in the procedure's order.
    ''' </summary>
    Private Shared Function NewLinkTable(ByVal name As String) As Global.System.Data.DataTable
        Dim table As Global.System.Data.DataTable = New Global.System.Data.DataTable(name)
        table.Columns.Add(New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Page_ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("LinkName", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("LinkURL", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("LinkPic", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        Return table
    End Function
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class Table1DataTable
        Inherits Global.System.Data.DataTable
        
        Friend Sub New()
            MyBase.New("Table1")
            AddPageColumns(Me)
        End Sub
        
        ''' <summary>
        ''' Copies only table-level settings and no columns. The columns come later from the merge.
        ''' </summary>
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New(table.TableName)
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If Not (table.Locale.ToString = table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
            Me.DisplayExpression = table.DisplayExpression
        End Sub
        
        ''' <summary>
        ''' Index runs from 0 to Rows.Count - 1; the content page reads Table1(0).Item("ID").
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal index As Integer) As Table1Row
            Get
                Return CType(Me.Rows(index),Table1Row)
            End Get
        End Property
        
        ''' <summary>
        ''' Lets the base Clone and Copy produce this typed table instead of a plain DataTable.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New Table1DataTable()
        End Function
        
        ''' <summary>
        ''' Every row this table creates is a Table1Row, which makes the cast in Item valid.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New Table1Row(builder)
        End Function
        
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(Table1Row)
        End Function
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class Table2DataTable
        Inherits Global.System.Data.DataTable
        
        Friend Sub New()
            MyBase.New("Table2")
            AddPageColumns(Me)
        End Sub
        
        ''' <summary>
        ''' Copies only table-level settings and no columns. The columns come later from the merge.
        ''' </summary>
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New(table.TableName)
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If Not (table.Locale.ToString = table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
            Me.DisplayExpression = table.DisplayExpression
        End Sub
        
        ''' <summary>
        ''' Index runs from 0 to Rows.Count - 1; the content page reads Table2(0).Item("ID").
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal index As Integer) As Table2Row
            Get
                Return CType(Me.Rows(index),Table2Row)
            End Get
        End Property
        
        ''' <summary>
        ''' Lets the base Clone and Copy produce this typed table instead of a plain DataTable.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New Table2DataTable()
        End Function
        
        ''' <summary>
        ''' Every row this table creates is a Table2Row, which makes the cast in Item valid.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New Table2Row(builder)
        End Function
        
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(Table2Row)
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class Table1Row
        Inherits Global.System.Data.DataRow
        
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class Table2Row
        Inherits Global.System.Data.DataRow
        
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub
    End Class
End Class
