Option Strict Off
Option Explicit On

'''<summary>
'''Class assignments as returned by the GetClassAssignment procedure.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Diagnostics.DebuggerStepThrough(),  _
 Global.System.ComponentModel.ToolboxItem(true)>  _
Public Class dsClassAssignments
    Inherits Global.System.Data.DataSet
    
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
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Not (strSchema) Is Nothing) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
        Else
            Me.InitClass
        End If
        Me.GetSerializationData(info, context)
    End Sub
    
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    Private Sub InitClass()
        Me.DataSetName = "dsClassAssignments"
        Me.Prefix = ""
        Me.Namespace = "http://www.tempuri.org/dsClassAssignments.xsd"
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        Me.CaseSensitive = false
        Me.EnforceConstraints = true
        Dim table As Global.System.Data.DataTable
        ' The edit and view pages map GetClassAssignment to as_ClassAssignments and then read
        ' Tables(0).Rows(0), so this table has to stay first.
        table = New Global.System.Data.DataTable("as_ClassAssignments")
        table.Columns.Add(New Global.System.Data.DataColumn("AsignID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("ClassPageID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("AsignTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Subject", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("StartDate", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("EndDate", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("SubmitDate", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Attachment", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("AssignmentHTML", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        Me.Tables.Add(table)
        ' The list pages map the same procedure to GetClassAssignment and read it by name.
        ' ViewAssignments fills it with MissingSchemaAction.Error, so every column the procedure
        ' returns must be here, and looks the selected row up with Rows.Find, which needs the
        ' AsignID key. The dates are kept as the text the procedure stores (VarChar(25)).
        table = New Global.System.Data.DataTable("GetClassAssignment")
        table.Columns.Add(New Global.System.Data.DataColumn("AsignID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("ClassPageID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("AsignTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Subject", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("StartDate", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("EndDate", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("SubmitDate", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Attachment", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("AssignmentHTML", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.PrimaryKey = New Global.System.Data.DataColumn() {table.Columns("AsignID")}
        Me.Tables.Add(table)
    End Sub
End Class
