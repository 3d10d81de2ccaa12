Option Strict Off
Option Explicit On

'''<summary>
'''Child pages of a page (the GetChildPages procedure) in the order linkmgr keeps in ColumnOrder.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Diagnostics.DebuggerStepThrough(),  _
 Global.System.ComponentModel.ToolboxItem(true)>  _
Public Class dsViewChildPagesS
    Inherits Global.System.Data.DataSet
    
    ''' <summary>
    ''' Calls InitClass, which gives the dataset a GetChildPages table with the same fifteen columns
    ''' as dsViewChildPages.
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
        ' GetValue throws when XmlSchema is absent from the stream. A Nothing value sends
        ' construction to the InitClass branch.
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Not (strSchema) Is Nothing) Then
            ' The schema is parsed into a separate DataSet, so its settings can be read and copied
            ' before anything is merged here.
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            ' Merge adds every stored table and column because of MissingSchemaAction.Add.
            ' preserveChanges is False, so incoming values replace existing ones.
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
        Else
            Me.InitClass
        End If
        ' Rows are restored only after the schema exists, so each value lands in a column of the
        ' right type.
        Me.GetSerializationData(info, context)
    End Sub
    
    ''' <summary>
    ''' With False, the designer leaves the Tables collection out of generated code, and InitClass
    ''' rebuilds it instead.
    ''' </summary>
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    Private Sub InitClass()
        ' The DataSetName differs from dsViewChildPages, but the table name below is the same. A
        ' fill that targets the GetChildPages table works on either dataset.
        Me.DataSetName = "dsViewChildPagesS"
        Me.Prefix = ""
        Me.Namespace = "http://www.tempuri.org/dsViewChildPagesS.xsd"
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        ' Comparisons ignore case and use en-US rules, so a sort or Select on PageName or URL
        ' behaves the same on every server.
        Me.CaseSensitive = false
        Me.EnforceConstraints = true
        Dim table As Global.System.Data.DataTable
        ' GetChildPages returns this column set. MgrLinks and linkmgr fill it with
        ' MissingSchemaAction.Error, so every column the procedure returns must exist here; the
        ' link grids also use URL, samewindow, external_link and menuitem, and linkmgr reads
        ' ColumnOrder.
        table = New Global.System.Data.DataTable("GetChildPages")
        ' Integer and Boolean columns reject values that cannot convert, so the procedure's types
        ' must match. Nulls become DBNull.
        table.Columns.Add(New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("PageName", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Body", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("BodyHeading", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("TopPicture", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("RightPicture", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("ParentID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("RightPicDesc", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("PageType", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        ' CanDelete, samewindow and menuitem are Boolean. A null from the database stays DBNull,
        ' and a reader that casts it straight to Boolean fails.
        table.Columns.Add(New Global.System.Data.DataColumn("CanDelete", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("URL", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("samewindow", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("external_link", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("menuitem", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element))
        ' ColumnOrder is an Integer, so ordering by it is numeric. A row with a null ColumnOrder
        ' holds DBNull.
        table.Columns.Add(New Global.System.Data.DataColumn("ColumnOrder", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        Me.Tables.Add(table)
    End Sub
End Class
