Option Strict Off
Option Explicit On

'''<summary>
'''Related contacts of a page (the GetRelContacts procedure), as shown on the content page.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Diagnostics.DebuggerStepThrough(),  _
 Global.System.ComponentModel.ToolboxItem(true)>  _
Public Class dsGetRelContacts
    Inherits Global.System.Data.DataSet
    
    ''' <summary>
    ''' Creates the GetRelContacts table immediately, so a fill has a table with typed columns
    ''' ready.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.InitClass
    End Sub
    
    ''' <summary>
    ''' Binary deserialization entry point. The stored schema is merged in before the row data is
    ''' read; without one, the fixed layout from InitClass is used.
    ''' </summary>
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New
        ' GetValue throws if XmlSchema was never stored; a stored Nothing instead falls through to
        ' InitClass.
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Not (strSchema) Is Nothing) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ' Parsing into a scratch DataSet lets its dataset-level settings be copied before the
            ' merge brings over its tables.
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            ' MissingSchemaAction.Add creates every table and column from the stored schema that
            ' this empty instance lacks.
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
        Else
            Me.InitClass
        End If
        ' Must run after the schema is in place, since it loads rows into the existing tables.
        Me.GetSerializationData(info, context)
    End Sub
    
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' InitClass defines no relations, and returning False keeps the collection out of designer
    ''' serialization.
    ''' </summary>
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    Private Sub InitClass()
        Me.DataSetName = "dsGetRelContacts"
        Me.Prefix = ""
        Me.Namespace = "http://www.tempuri.org/dsGetRelContacts.xsd"
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        Me.CaseSensitive = false
        ' EnforceConstraints is on, but no key or unique constraint is defined, so duplicate IDs
        ' and nulls are still accepted.
        Me.EnforceConstraints = true
        Dim table As Global.System.Data.DataTable
        ' Column order follows the procedure's result set; an adapter fill maps by column name, so
        ' the order matters only for positional reads such as Item(0).
        table = New Global.System.Data.DataTable("GetRelContacts")
        table.Columns.Add(New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Page_ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Heading", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("InfoText", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        ' The only table, reachable as Tables(0) or by its name.
        Me.Tables.Add(table)
    End Sub
End Class
