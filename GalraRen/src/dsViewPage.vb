Option Strict Off
Option Explicit On

'''<summary>
'''One page record (the GetPageInfo procedure). MgrContent reads it through the typed GetPageInfo
'''property.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Diagnostics.DebuggerStepThrough(),  _
 Global.System.ComponentModel.ToolboxItem(true)>  _
Public Class dsViewPage
    Inherits Global.System.Data.DataSet
    
    ''' <summary>
    ''' Cached reference to the single table. It is Nothing when a deserialized schema carried no
    ''' GetPageInfo table.
    ''' </summary>
    Private tableGetPageInfo As GetPageInfoDataTable
    
    Public Sub New()
        MyBase.New
        Me.InitClass
    End Sub
    
    ''' <summary>
    ''' Binary deserialization entry point. The typed table is rebuilt from the stored schema before
    ''' the row data is read; without a schema, the fixed layout from InitClass is used.
    ''' </summary>
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Not (strSchema) Is Nothing) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("GetPageInfo")) Is Nothing) Then
                Me.Tables.Add(New GetPageInfoDataTable(ds.Tables("GetPageInfo")))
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
    Public ReadOnly Property GetPageInfo() As GetPageInfoDataTable
        Get
            Return Me.tableGetPageInfo
        End Get
    End Property
    
    ''' <summary>
    ''' The base clone builds the table through CreateInstance; InitVars then points the cached
    ''' field at the clone's own table.
    ''' </summary>
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As dsViewPage = CType(MyBase.Clone,dsViewPage)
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
        Me.tableGetPageInfo = CType(Me.Tables("GetPageInfo"),GetPageInfoDataTable)
    End Sub
    
    Private Sub InitClass()
        Me.DataSetName = "dsViewPage"
        Me.Prefix = ""
        Me.Namespace = "http://www.tempuri.org/dsViewPage.xsd"
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        Me.CaseSensitive = false
        Me.EnforceConstraints = true
        Me.tableGetPageInfo = New GetPageInfoDataTable()
        Me.Tables.Add(Me.tableGetPageInfo)
    End Sub
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class GetPageInfoDataTable
        Inherits Global.System.Data.DataTable
        
        Friend Sub New()
            MyBase.New("GetPageInfo")
            Me.InitClass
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
        ''' Lets the base Clone and Copy produce this typed table instead of a plain DataTable.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New GetPageInfoDataTable()
        End Function
        
        ''' <summary>
        ''' The columns the GetPageInfo procedure returns, in its order. The adapters map ID through
        ''' RightPicDesc; MgrContent also reads PageType (and Body and ID) from Rows(0).
        ''' </summary>
        Private Sub InitClass()
            MyBase.Columns.Add(New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
            MyBase.Columns.Add(New Global.System.Data.DataColumn("PageName", GetType(String), Nothing, Global.System.Data.MappingType.Element))
            MyBase.Columns.Add(New Global.System.Data.DataColumn("Body", GetType(String), Nothing, Global.System.Data.MappingType.Element))
            MyBase.Columns.Add(New Global.System.Data.DataColumn("BodyHeading", GetType(String), Nothing, Global.System.Data.MappingType.Element))
            MyBase.Columns.Add(New Global.System.Data.DataColumn("TopPicture", GetType(String), Nothing, Global.System.Data.MappingType.Element))
            MyBase.Columns.Add(New Global.System.Data.DataColumn("RightPicture", GetType(String), Nothing, Global.System.Data.MappingType.Element))
            MyBase.Columns.Add(New Global.System.Data.DataColumn("ParentID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
            MyBase.Columns.Add(New Global.System.Data.DataColumn("RightPicDesc", GetType(String), Nothing, Global.System.Data.MappingType.Element))
            MyBase.Columns.Add(New Global.System.Data.DataColumn("PageType", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        End Sub
    End Class
End Class
