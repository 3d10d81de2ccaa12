Option Strict Off
Option Explicit On

'''<summary>
'''Teacher records (the GetTeacherInfo procedure).
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Diagnostics.DebuggerStepThrough(),  _
 Global.System.ComponentModel.ToolboxItem(true)>  _
Public Class dsTeachers
    Inherits Global.System.Data.DataSet
    
    ''' <summary>
    ''' Calls InitClass, so the dataset always starts with the GetTeacherInfo table and all its text
    ''' columns.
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
        ' SerializationInfo.GetValue throws a SerializationException when the stream has no
        ' XmlSchema entry. It returns Nothing only when Nothing was stored, and that case falls
        ' through to InitClass.
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        ' The stored schema is read into a scratch DataSet first, so its settings can be copied
        ' over before its tables are merged into this instance.
        If (Not (strSchema) Is Nothing) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            ' Passing False for preserveChanges and MissingSchemaAction.Add means every table and
            ' column in the stored schema is added, even one that InitClass does not define.
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
        Else
            Me.InitClass
        End If
        ' GetSerializationData reads the row data into the tables that now exist. It has to follow
        ' the schema step, or there are no columns to fill.
        Me.GetSerializationData(info, context)
    End Sub
    
    ''' <summary>
    ''' Returning False keeps the designer from serializing the Tables collection, because InitClass
    ''' rebuilds it on every construction.
    ''' </summary>
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' No relations exist in this dataset, so there is nothing for the designer to persist.
    ''' </summary>
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    Private Sub InitClass()
        Me.DataSetName = "dsTeachers"
        Me.Prefix = ""
        Me.Namespace = "http://www.tempuri.org/dsTeachers.xsd"
        ' A fixed en-US locale makes sorting and comparing names give the same order on any server
        ' culture.
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        Me.CaseSensitive = false
        ' EnforceConstraints is on, but the table declares no keys or unique columns, so duplicate
        ' teacher rows are accepted.
        Me.EnforceConstraints = true
        Dim table As Global.System.Data.DataTable
        ' MgrTeachers reads Tables(0); all columns are text.
        table = New Global.System.Data.DataTable("GetTeacherInfo")
        ' Every column, including LoginName and Password, is a String with no expression and no
        ' default. Fields the procedure leaves null are stored as DBNull, so readers need to test
        ' for DBNull before using the value as text.
        table.Columns.Add(New Global.System.Data.DataColumn("LoginName", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Password", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Title", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("FirstName", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("MiddleName", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("LastName", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        ' Room and the address and phone columns are free text, so numbers such as Telephone or
        ' ZipCode keep leading zeros and any formatting just as the procedure returns them.
        table.Columns.Add(New Global.System.Data.DataColumn("Room", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Address1", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Address2", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Telephone", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("CellPhone", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Fax", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Website", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("ZipCode", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("City", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("State", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Country", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        ' PicturePath is kept as plain text, and nothing here checks that the file it names
        ' exists.
        table.Columns.Add(New Global.System.Data.DataColumn("PicturePath", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Description", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        ' GradeLevel is text rather than a number, so sorting on it is alphabetical. For example,
        ' "10" sorts before "9".
        table.Columns.Add(New Global.System.Data.DataColumn("GradeLevel", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Education", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Experience", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        table.Columns.Add(New Global.System.Data.DataColumn("Catechesis", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        ' The column order follows the Add calls, so Tables(0).Columns(0) is LoginName and the
        ' last index, 23, is PersonalReflection.
        table.Columns.Add(New Global.System.Data.DataColumn("PersonalReflection", GetType(String), Nothing, Global.System.Data.MappingType.Element))
        Me.Tables.Add(table)
    End Sub
End Class
