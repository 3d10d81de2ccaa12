' Holds census records in memory as one typed table and gives typed access to its columns, rows
' and row events. DsAllCensus owns a single getAllCensusDataTable with twenty-three columns keyed
' by an auto-incrementing ID. Each getAllCensusRow exposes those columns as typed properties, with
' null tests and null setters for the nullable ones. getAllCensusRowChangeEvent carries a typed
' row and its action to the table's typed events. Three layers cache references: the table field
' in the DataSet, the column fields in the table and the table field in each row. InitVars must
' refresh the first two whenever the schema is rebuilt by cloning, reading XML, deserializing or
' removing a table.
Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Diagnostics.DebuggerStepThrough(),  _
 Global.System.ComponentModel.ToolboxItem(true)>  _
Public Class DsAllCensus
    Inherits Global.System.Data.DataSet
    
    ''' <summary>
    ''' Typed handle on the one table. InitVars keeps it in step with Tables by name, and it becomes
    ''' Nothing once no table named getAllCensus is in the collection.
    ''' </summary>
    Private tablegetAllCensus As getAllCensusDataTable
    
    ''' <summary>
    ''' Builds the default schema before attaching the schema-change handler. The handler acts only
    ''' on removals, so from then on removing a table or relation re-runs InitVars and clears stale
    ''' cached references.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.InitClass
        ' One handler instance serves both the Tables and Relations collections.
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler Me.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    ''' <summary>
    ''' Rebuilds the DataSet from serialization data. If the stream carries a schema string, that
    ''' schema is reloaded into a plain DataSet and copied across. Otherwise the default schema from
    ''' InitClass is used. In both cases GetSerializationData then reads the table data into
    ''' whatever tables now exist.
    ''' </summary>
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New
        ' GetValue raises SerializationException if the stream has no XmlSchema entry at all. An
        ' entry whose value is Nothing takes the Else branch instead.
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Not (strSchema) Is Nothing) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            ' The copy constructor copies only table-level settings, not columns. The columns, and
            ' any constraints, arrive through the Merge below.
            If (Not (ds.Tables("getAllCensus")) Is Nothing) Then
                Me.Tables.Add(New getAllCensusDataTable(ds.Tables("getAllCensus")))
            End If
            ' DataSet-wide settings are copied before Merge, so the merged table sits under the
            ' same name, namespace, locale and case rule as the source schema.
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            ' MissingSchemaAction.Add creates every column and table the typed DataSet lacks. The
            ' copy-constructed table starts with no columns, so all of its columns come from this
            ' call.
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            ' Must follow Merge: only then do the columns exist for the table's column fields to
            ' bind to.
            Me.InitVars
        Else
            ' No schema in the stream, so this falls back to the same default schema the
            ' parameterless constructor builds.
            Me.InitClass
        End If
        ' Runs after the schema is in place so the incoming data has tables and columns to land
        ' in.
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        ' Handlers are attached only after the rebuild, so the steps above never trigger
        ' SchemaChanged.
        AddHandler Me.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property getAllCensus() As getAllCensusDataTable
        Get
            ' Returns the cached field rather than looking the table up. It therefore reflects the
            ' last InitVars and is Nothing after the table has been removed.
            Return Me.tablegetAllCensus
        End Get
    End Property
    
    Public Overrides Function Clone() As Global.System.Data.DataSet
        ' The base Clone copies structure without rows. InitVars then rebinds the clone's table
        ' field, by name, to the table the clone actually holds.
        Dim cln As DsAllCensus = CType(MyBase.Clone,DsAllCensus)
        cln.InitVars
        Return cln
    End Function
    
    ''' <summary>
    ''' Returning False stops component serialization from persisting the Tables collection, because
    ''' InitClass recreates it.
    ''' </summary>
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' Same as for Tables: relations are not persisted separately.
    ''' </summary>
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' Reset discards the current schema and data, so the incoming XML defines both. The rest
    ''' follows the same wrap, copy-settings, Merge, InitVars order as the serialization
    ''' constructor.
    ''' </summary>
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        Me.Reset
        Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
        ' ReadXml on a plain DataSet reads the schema (inline or inferred) together with the rows.
        ds.ReadXml(reader)
        ' If the XML has no getAllCensus table, no typed table is created and InitVars leaves the
        ' field as Nothing. Other tables in the XML are still merged in as plain DataTables.
        If (Not (ds.Tables("getAllCensus")) Is Nothing) Then
            Me.Tables.Add(New getAllCensusDataTable(ds.Tables("getAllCensus")))
        End If
        Me.DataSetName = ds.DataSetName
        Me.Prefix = ds.Prefix
        Me.Namespace = ds.Namespace
        Me.Locale = ds.Locale
        Me.CaseSensitive = ds.CaseSensitive
        Me.EnforceConstraints = ds.EnforceConstraints
        ' Here the plain DataSet also holds rows, so Merge copies data as well as columns into the
        ' typed table.
        Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
        Me.InitVars
    End Sub
    
    ''' <summary>
    ''' Writes the current schema to an in-memory stream and reads it back as an XmlSchema object
    ''' for XML serialization.
    ''' </summary>
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        ' Rewinds the stream; without it the reader would start at the end of the written schema
        ' and find nothing.
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    ''' <summary>
    ''' Refreshes the cached table field by name, then the table's own column fields. Clone,
    ''' ReadXmlSerializable, the serialization constructor and SchemaChanged all call it after the
    ''' table or its columns may have been replaced.
    ''' </summary>
    Friend Overloads Sub InitVars()
        ' Tables(name) gives Nothing when the table is absent, and the cast passes Nothing
        ' through. A plain DataTable under this name would make the cast throw
        ' InvalidCastException.
        Me.tablegetAllCensus = CType(Me.Tables("getAllCensus"),getAllCensusDataTable)
        If (Not (Me.tablegetAllCensus) Is Nothing) Then
            Me.tablegetAllCensus.InitVars
        End If
    End Sub
    
    ''' <summary>
    ''' Default schema: sets the DataSet-wide options, then creates and adds the single typed table,
    ''' which builds its own columns and key.
    ''' </summary>
    Private Sub InitClass()
        Me.DataSetName = "dsAllCensus"
        Me.Prefix = ""
        Me.Namespace = "http://www.tempuri.org/dsAllCensus.xsd"
        ' A fixed en-US locale makes culture-dependent string comparison in sorting and filtering
        ' behave the same on every machine.
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        ' String comparisons in Select, sort and filter expressions ignore case; for example, a
        ' filter on LName = 'smith' also matches "Smith".
        Me.CaseSensitive = false
        ' Constraints, including the ID key and the IsArchive non-null rule, are checked on each
        ' change rather than deferred.
        Me.EnforceConstraints = true
        ' The field is set directly because SchemaChanged ignores additions and would not set it.
        Me.tablegetAllCensus = New getAllCensusDataTable()
        Me.Tables.Add(Me.tablegetAllCensus)
    End Sub
    
    ''' <summary>
    ''' Returning False keeps component serialization from writing out the getAllCensus property
    ''' separately.
    ''' </summary>
    Private Function ShouldSerializegetAllCensus() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' Reacts only to removals. When a table or relation leaves its collection, InitVars re-reads
    ''' the field, which becomes Nothing if the getAllCensus table was the one removed. Additions
    ''' are ignored, so a table added later under that name is not picked up until InitVars runs by
    ''' another path.
    ''' </summary>
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    ''' <summary>
    ''' Signature shared by the four typed row events. Handlers get the typed row and the
    ''' DataRowAction from the base event.
    ''' </summary>
    Public Delegate Sub getAllCensusRowChangeEventHandler(ByVal sender As Object, ByVal e As getAllCensusRowChangeEvent)
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class getAllCensusDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        ''' <summary>
        ''' Column fields cache the DataColumn objects so row properties index by column object
        ''' rather than by name. InitClass creates them, and InitVars rebinds them by name after the
        ''' columns are replaced.
        ''' </summary>
        Private columnID As Global.System.Data.DataColumn
        
        Private columnFName1 As Global.System.Data.DataColumn
        
        Private columnLName As Global.System.Data.DataColumn
        
        Private columnAddress1 As Global.System.Data.DataColumn
        
        Private columnPhone1 As Global.System.Data.DataColumn
        
        Private columnEmail1 As Global.System.Data.DataColumn
        
        Private columnPlaceofEmployment1 As Global.System.Data.DataColumn
        
        Private columnTalents1 As Global.System.Data.DataColumn
        
        Private columnGalraRenGraduate1 As Global.System.Data.DataColumn
        
        Private columnGraduateDate1 As Global.System.Data.DataColumn
        
        Private columnMaritalStatus1 As Global.System.Data.DataColumn
        
        Private columnFName2 As Global.System.Data.DataColumn
        
        Private columnMaidenName As Global.System.Data.DataColumn
        
        Private columnAddress2 As Global.System.Data.DataColumn
        
        Private columnPhone2 As Global.System.Data.DataColumn
        
        Private columnEmail2 As Global.System.Data.DataColumn
        
        Private columnTalents2 As Global.System.Data.DataColumn
        
        Private columnGalraRenGraduate2 As Global.System.Data.DataColumn
        
        Private columnGraduateDate2 As Global.System.Data.DataColumn
        
        Private columnIsArchive As Global.System.Data.DataColumn
        
        Private columnReasonToLeave As Global.System.Data.DataColumn
        
        Private columnIP As Global.System.Data.DataColumn
        
        Private columnPostDate As Global.System.Data.DataColumn
        
        ''' <summary>
        ''' Fresh table: named getAllCensus, with all columns, the ID primary key and the non-null
        ''' rules built by InitClass.
        ''' </summary>
        Friend Sub New()
            MyBase.New("getAllCensus")
            Me.InitClass
        End Sub
        
        ''' <summary>
        ''' Copies table-level settings from an untyped table but creates no columns. The caller
        ''' must merge columns in and then call InitVars. The table's DataSet must be set, because
        ''' its settings are read for comparison.
        ''' </summary>
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New(table.TableName)
            ' A setting is copied only when it differs from the owning DataSet's. Otherwise it is
            ' left unset, so the table follows the DataSet it joins.
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            ' Locales are compared by their names: "en-US" against "en-US" counts as equal, and
            ' nothing is copied.
            If Not (table.Locale.ToString = table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            ' Prefix, MinimumCapacity and DisplayExpression are copied unconditionally.
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
            Me.DisplayExpression = table.DisplayExpression
        End Sub
        
        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                ' Rows.Count includes rows marked deleted until their changes are accepted.
                Return Me.Rows.Count
            End Get
        End Property
        
        ''' <summary>
        ''' These accessors return the cached fields. They give Nothing for any column that InitVars
        ''' did not find by name.
        ''' </summary>
        Friend ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property
        
        Friend ReadOnly Property FName1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFName1
            End Get
        End Property
        
        Friend ReadOnly Property LNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLName
            End Get
        End Property
        
        Friend ReadOnly Property Address1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnAddress1
            End Get
        End Property
        
        Friend ReadOnly Property Phone1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnPhone1
            End Get
        End Property
        
        Friend ReadOnly Property Email1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnEmail1
            End Get
        End Property
        
        Friend ReadOnly Property PlaceofEmployment1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnPlaceofEmployment1
            End Get
        End Property
        
        Friend ReadOnly Property Talents1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnTalents1
            End Get
        End Property
        
        Friend ReadOnly Property GalraRenGraduate1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnGalraRenGraduate1
            End Get
        End Property
        
        Friend ReadOnly Property GraduateDate1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnGraduateDate1
            End Get
        End Property
        
        Friend ReadOnly Property MaritalStatus1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnMaritalStatus1
            End Get
        End Property
        
        Friend ReadOnly Property FName2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFName2
            End Get
        End Property
        
        Friend ReadOnly Property MaidenNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMaidenName
            End Get
        End Property
        
        Friend ReadOnly Property Address2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnAddress2
            End Get
        End Property
        
        Friend ReadOnly Property Phone2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnPhone2
            End Get
        End Property
        
        Friend ReadOnly Property Email2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnEmail2
            End Get
        End Property
        
        Friend ReadOnly Property Talents2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnTalents2
            End Get
        End Property
        
        Friend ReadOnly Property GalraRenGraduate2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnGalraRenGraduate2
            End Get
        End Property
        
        Friend ReadOnly Property GraduateDate2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnGraduateDate2
            End Get
        End Property
        
        Friend ReadOnly Property IsArchiveColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsArchive
            End Get
        End Property
        
        Friend ReadOnly Property ReasonToLeaveColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnReasonToLeave
            End Get
        End Property
        
        Friend ReadOnly Property IPColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIP
            End Get
        End Property
        
        Friend ReadOnly Property PostDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPostDate
            End Get
        End Property
        
        Public Default ReadOnly Property Item(ByVal index As Integer) As getAllCensusRow
            Get
                ' Zero-based position in Rows; an index outside 0 to Count minus 1 makes Rows
                ' throw. The cast holds because NewRowFromBuilder makes every row a
                ' getAllCensusRow.
                Return CType(Me.Rows(index),getAllCensusRow)
            End Get
        End Property
        
        ''' <summary>
        ''' Raised by the OnRow overrides below, each after the matching base DataTable event.
        ''' </summary>
        Public Event getAllCensusRowChanged As getAllCensusRowChangeEventHandler
        
        Public Event getAllCensusRowChanging As getAllCensusRowChangeEventHandler
        
        Public Event getAllCensusRowDeleted As getAllCensusRowChangeEventHandler
        
        Public Event getAllCensusRowDeleting As getAllCensusRowChangeEventHandler
        
        ''' <summary>
        ''' Adds a row from NewgetAllCensusRow. IsArchive must be set first, because it does not
        ''' allow DBNull and Rows.Add rejects the row otherwise.
        ''' </summary>
        Public Overloads Sub AddgetAllCensusRow(ByVal row As getAllCensusRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' Builds and adds a row from values in one call. ID is not a parameter because the table
        ''' assigns it.
        ''' </summary>
        Public Overloads Function AddgetAllCensusRow( _
                    ByVal FName1 As String,  _
                    ByVal LName As String,  _
                    ByVal Address1 As String,  _
                    ByVal Phone1 As String,  _
                    ByVal Email1 As String,  _
                    ByVal PlaceofEmployment1 As String,  _
                    ByVal Talents1 As String,  _
                    ByVal GalraRenGraduate1 As Boolean,  _
                    ByVal GraduateDate1 As Integer,  _
                    ByVal MaritalStatus1 As String,  _
                    ByVal FName2 As String,  _
                    ByVal MaidenName As String,  _
                    ByVal Address2 As String,  _
                    ByVal Phone2 As String,  _
                    ByVal Email2 As String,  _
                    ByVal Talents2 As String,  _
                    ByVal GalraRenGraduate2 As Boolean,  _
                    ByVal GraduateDate2 As Integer,  _
                    ByVal IsArchive As Boolean,  _
                    ByVal ReasonToLeave As String,  _
                    ByVal IP As String,  _
                    ByVal PostDate As Date) As getAllCensusRow
            Dim rowgetAllCensusRow As getAllCensusRow = CType(Me.NewRow,getAllCensusRow)
            ' Values must follow the column order of InitClass exactly, 23 in all. Nothing in the
            ' first slot leaves ID to the auto-increment: with the default seed 0 and step 1, the
            ' first row on an empty table gets ID 0 and the next gets 1. A String argument of
            ' Nothing leaves that column at its default, DBNull. The Boolean, Integer and Date
            ' parameters always carry a value, so DBNull in those columns needs the row's Set-Null
            ' methods.
            rowgetAllCensusRow.ItemArray = New Object() {Nothing, FName1, LName, Address1, Phone1, Email1, PlaceofEmployment1, Talents1, GalraRenGraduate1, GraduateDate1, MaritalStatus1, FName2, MaidenName, Address2, Phone2, Email2, Talents2, GalraRenGraduate2, GraduateDate2, IsArchive, ReasonToLeave, IP, PostDate}
            ' Rows.Add checks the ID key and the IsArchive rule and raises the changing and
            ' changed events.
            Me.Rows.Add(rowgetAllCensusRow)
            Return rowgetAllCensusRow
        End Function
        
        ''' <summary>
        ''' Rows.Find searches the primary key declared in InitClass, which is ID alone. It returns
        ''' Nothing when no row matches; for example, FindByID(7) on a table whose IDs run 0 to 5
        ''' returns Nothing.
        ''' </summary>
        Public Function FindByID(ByVal ID As Integer) As getAllCensusRow
            Return CType(Me.Rows.Find(New Object() {ID}),getAllCensusRow)
        End Function
        
        Public Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            ' Enumerates Rows directly, so For Each yields the typed rows, including those marked
            ' deleted.
            Return Me.Rows.GetEnumerator
        End Function
        
        Public Overrides Function Clone() As Global.System.Data.DataTable
            ' The base Clone copies structure into an instance from CreateInstance. InitVars then
            ' rebinds the column fields to the clone's own columns.
            Dim cln As getAllCensusDataTable = CType(MyBase.Clone,getAllCensusDataTable)
            cln.InitVars
            Return cln
        End Function
        
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            ' Makes base clone and copy operations produce this typed table rather than a plain
            ' DataTable.
            Return New getAllCensusDataTable()
        End Function
        
        ''' <summary>
        ''' Looks each column up by name. A missing column leaves its field Nothing, and row
        ''' properties that use it then fail.
        ''' </summary>
        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnFName1 = MyBase.Columns("FName1")
            Me.columnLName = MyBase.Columns("LName")
            Me.columnAddress1 = MyBase.Columns("Address1")
            Me.columnPhone1 = MyBase.Columns("Phone1")
            Me.columnEmail1 = MyBase.Columns("Email1")
            Me.columnPlaceofEmployment1 = MyBase.Columns("PlaceofEmployment1")
            Me.columnTalents1 = MyBase.Columns("Talents1")
            Me.columnGalraRenGraduate1 = MyBase.Columns("GalraRenGraduate1")
            Me.columnGraduateDate1 = MyBase.Columns("GraduateDate1")
            Me.columnMaritalStatus1 = MyBase.Columns("MaritalStatus1")
            Me.columnFName2 = MyBase.Columns("FName2")
            Me.columnMaidenName = MyBase.Columns("MaidenName")
            Me.columnAddress2 = MyBase.Columns("Address2")
            Me.columnPhone2 = MyBase.Columns("Phone2")
            Me.columnEmail2 = MyBase.Columns("Email2")
            Me.columnTalents2 = MyBase.Columns("Talents2")
            Me.columnGalraRenGraduate2 = MyBase.Columns("GalraRenGraduate2")
            Me.columnGraduateDate2 = MyBase.Columns("GraduateDate2")
            Me.columnIsArchive = MyBase.Columns("IsArchive")
            Me.columnReasonToLeave = MyBase.Columns("ReasonToLeave")
            Me.columnIP = MyBase.Columns("IP")
            Me.columnPostDate = MyBase.Columns("PostDate")
        End Sub
        
        Private Sub InitClass()
            ' The order of the Columns.Add calls below defines the ItemArray order used by the add
            ' overload. GraduateDate1 and GraduateDate2 are Integer columns, not dates; PostDate
            ' is the only Date column.
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnFName1 = New Global.System.Data.DataColumn("FName1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFName1)
            Me.columnLName = New Global.System.Data.DataColumn("LName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLName)
            Me.columnAddress1 = New Global.System.Data.DataColumn("Address1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAddress1)
            Me.columnPhone1 = New Global.System.Data.DataColumn("Phone1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPhone1)
            Me.columnEmail1 = New Global.System.Data.DataColumn("Email1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEmail1)
            Me.columnPlaceofEmployment1 = New Global.System.Data.DataColumn("PlaceofEmployment1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPlaceofEmployment1)
            Me.columnTalents1 = New Global.System.Data.DataColumn("Talents1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTalents1)
            Me.columnGalraRenGraduate1 = New Global.System.Data.DataColumn("GalraRenGraduate1", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGalraRenGraduate1)
            Me.columnGraduateDate1 = New Global.System.Data.DataColumn("GraduateDate1", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGraduateDate1)
            Me.columnMaritalStatus1 = New Global.System.Data.DataColumn("MaritalStatus1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMaritalStatus1)
            Me.columnFName2 = New Global.System.Data.DataColumn("FName2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFName2)
            Me.columnMaidenName = New Global.System.Data.DataColumn("MaidenName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMaidenName)
            Me.columnAddress2 = New Global.System.Data.DataColumn("Address2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAddress2)
            Me.columnPhone2 = New Global.System.Data.DataColumn("Phone2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPhone2)
            Me.columnEmail2 = New Global.System.Data.DataColumn("Email2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEmail2)
            Me.columnTalents2 = New Global.System.Data.DataColumn("Talents2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTalents2)
            Me.columnGalraRenGraduate2 = New Global.System.Data.DataColumn("GalraRenGraduate2", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGalraRenGraduate2)
            Me.columnGraduateDate2 = New Global.System.Data.DataColumn("GraduateDate2", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGraduateDate2)
            Me.columnIsArchive = New Global.System.Data.DataColumn("IsArchive", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsArchive)
            Me.columnReasonToLeave = New Global.System.Data.DataColumn("ReasonToLeave", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReasonToLeave)
            Me.columnIP = New Global.System.Data.DataColumn("IP", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIP)
            Me.columnPostDate = New Global.System.Data.DataColumn("PostDate", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPostDate)
            ' The True argument makes this unique constraint the primary key on ID, which
            ' Rows.Find in FindByID relies on.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnID}, true))
            ' The table supplies each ID, and the next four settings together make ID a non-null,
            ' unique, read-only key that callers do not write.
            Me.columnID.AutoIncrement = true
            Me.columnID.AllowDBNull = false
            Me.columnID.ReadOnly = true
            Me.columnID.Unique = true
            ' IsArchive is the only other non-null column, so it has no null-test pair and its
            ' getter has no DBNull handling.
            Me.columnIsArchive.AllowDBNull = false
        End Sub
        
        Public Function NewgetAllCensusRow() As getAllCensusRow
            ' Returns a detached typed row whose other columns start at their default, DBNull. It
            ' joins the table only through AddgetAllCensusRow(row).
            Return CType(Me.NewRow,getAllCensusRow)
        End Function
        
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            ' NewRow calls this, so every row is a getAllCensusRow and the casts in Item, FindByID
            ' and the event overrides hold.
            Return New getAllCensusRow(builder)
        End Function
        
        Protected Overrides Function GetRowType() As Global.System.Type
            ' Tells the base table which row type to use when it allocates row arrays.
            Return GetType(getAllCensusRow)
        End Function
        
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            ' Base handler first, so the plain RowChanged event fires before the typed one. Each
            ' typed event wraps the same row and action.
            MyBase.OnRowChanged(e)
            RaiseEvent getAllCensusRowChanged(Me, New getAllCensusRowChangeEvent(CType(e.Row,getAllCensusRow), e.Action))
        End Sub
        
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            ' The typed changing event fires after the base one, with the row before the change is
            ' committed.
            MyBase.OnRowChanging(e)
            RaiseEvent getAllCensusRowChanging(Me, New getAllCensusRowChangeEvent(CType(e.Row,getAllCensusRow), e.Action))
        End Sub
        
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            ' Handlers see the row in the Deleted state, so its current values cannot be read
            ' through the typed properties.
            MyBase.OnRowDeleted(e)
            RaiseEvent getAllCensusRowDeleted(Me, New getAllCensusRowChangeEvent(CType(e.Row,getAllCensusRow), e.Action))
        End Sub
        
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            ' Fires before the delete takes effect, while the row's values can still be read.
            MyBase.OnRowDeleting(e)
            RaiseEvent getAllCensusRowDeleting(Me, New getAllCensusRowChangeEvent(CType(e.Row,getAllCensusRow), e.Action))
        End Sub
        
        Public Sub RemovegetAllCensusRow(ByVal row As getAllCensusRow)
            ' Rows.Remove drops the row from Rows at once rather than keeping it as a pending
            ' deletion, as Delete on the row would.
            Me.Rows.Remove(row)
        End Sub
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class getAllCensusRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' Typed table cached at construction, so properties reach the column fields without
        ''' casting Table on each access.
        ''' </summary>
        Private tablegetAllCensus As getAllCensusDataTable
        
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            ' Table is already set by the builder here, and the cast holds because only the typed
            ' table creates these rows.
            Me.tablegetAllCensus = CType(Me.Table,getAllCensusDataTable)
        End Sub
        
        Public Property ID() As Integer
            Get
                ' No DBNull guard, since ID is auto-assigned and its column disallows DBNull.
                Return CType(Me(Me.tablegetAllCensus.IDColumn),Integer)
            End Get
            Set
                Me(Me.tablegetAllCensus.IDColumn) = value
            End Set
        End Property
        
        Public Property FName1() As String
            Get
                Try 
                    ' Casting DBNull to String throws InvalidCastException, which is rethrown here
                    ' as StrongTypingException. Test IsFName1Null first to avoid it. Every
                    ' nullable getter below follows the same pattern.
                    Return CType(Me(Me.tablegetAllCensus.FName1Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                ' Setters store the value as given; SetFName1Null is the way to store DBNull.
                Me(Me.tablegetAllCensus.FName1Column) = value
            End Set
        End Property
        
        Public Property LName() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.LNameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.LNameColumn) = value
            End Set
        End Property
        
        Public Property Address1() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.Address1Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.Address1Column) = value
            End Set
        End Property
        
        Public Property Phone1() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.Phone1Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.Phone1Column) = value
            End Set
        End Property
        
        Public Property Email1() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.Email1Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.Email1Column) = value
            End Set
        End Property
        
        Public Property PlaceofEmployment1() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.PlaceofEmployment1Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.PlaceofEmployment1Column) = value
            End Set
        End Property
        
        Public Property Talents1() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.Talents1Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.Talents1Column) = value
            End Set
        End Property
        
        ''' <summary>
        ''' Boolean cannot hold a missing value. DBNull is distinct from False and must be tested
        ''' with IsGalraRenGraduate1Null.
        ''' </summary>
        Public Property GalraRenGraduate1() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.GalraRenGraduate1Column),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.GalraRenGraduate1Column) = value
            End Set
        End Property
        
        Public Property GraduateDate1() As Integer
            Get
                Try 
                    ' Integer cast: the graduate dates are stored as whole numbers, not Date
                    ' values.
                    Return CType(Me(Me.tablegetAllCensus.GraduateDate1Column),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.GraduateDate1Column) = value
            End Set
        End Property
        
        Public Property MaritalStatus1() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.MaritalStatus1Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.MaritalStatus1Column) = value
            End Set
        End Property
        
        Public Property FName2() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.FName2Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.FName2Column) = value
            End Set
        End Property
        
        Public Property MaidenName() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.MaidenNameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.MaidenNameColumn) = value
            End Set
        End Property
        
        Public Property Address2() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.Address2Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.Address2Column) = value
            End Set
        End Property
        
        Public Property Phone2() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.Phone2Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.Phone2Column) = value
            End Set
        End Property
        
        Public Property Email2() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.Email2Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.Email2Column) = value
            End Set
        End Property
        
        Public Property Talents2() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.Talents2Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.Talents2Column) = value
            End Set
        End Property
        
        Public Property GalraRenGraduate2() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.GalraRenGraduate2Column),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.GalraRenGraduate2Column) = value
            End Set
        End Property
        
        Public Property GraduateDate2() As Integer
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.GraduateDate2Column),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.GraduateDate2Column) = value
            End Set
        End Property
        
        Public Property IsArchive() As Boolean
            Get
                ' On a row from NewgetAllCensusRow whose IsArchive is still DBNull, this cast
                ' throws InvalidCastException directly, because nothing wraps it.
                Return CType(Me(Me.tablegetAllCensus.IsArchiveColumn),Boolean)
            End Get
            Set
                Me(Me.tablegetAllCensus.IsArchiveColumn) = value
            End Set
        End Property
        
        Public Property ReasonToLeave() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.ReasonToLeaveColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.ReasonToLeaveColumn) = value
            End Set
        End Property
        
        Public Property IP() As String
            Get
                Try 
                    Return CType(Me(Me.tablegetAllCensus.IPColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.IPColumn) = value
            End Set
        End Property
        
        Public Property PostDate() As Date
            Get
                Try 
                    ' PostDate is the one Date-typed property; DBNull raises StrongTypingException
                    ' like the others.
                    Return CType(Me(Me.tablegetAllCensus.PostDateColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tablegetAllCensus.PostDateColumn) = value
            End Set
        End Property
        
        Public Function IsFName1Null() As Boolean
            ' Tests the stored value for DBNull; use it before reading FName1.
            Return Me.IsNull(Me.tablegetAllCensus.FName1Column)
        End Function
        
        Public Sub SetFName1Null()
            ' Stores DBNull through the same indexer the setter uses, so the changing and changed
            ' events fire as for any edit.
            Me(Me.tablegetAllCensus.FName1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsLNameNull() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.LNameColumn)
        End Function
        
        Public Sub SetLNameNull()
            Me(Me.tablegetAllCensus.LNameColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsAddress1Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.Address1Column)
        End Function
        
        Public Sub SetAddress1Null()
            Me(Me.tablegetAllCensus.Address1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsPhone1Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.Phone1Column)
        End Function
        
        Public Sub SetPhone1Null()
            Me(Me.tablegetAllCensus.Phone1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsEmail1Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.Email1Column)
        End Function
        
        Public Sub SetEmail1Null()
            Me(Me.tablegetAllCensus.Email1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsPlaceofEmployment1Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.PlaceofEmployment1Column)
        End Function
        
        Public Sub SetPlaceofEmployment1Null()
            Me(Me.tablegetAllCensus.PlaceofEmployment1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsTalents1Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.Talents1Column)
        End Function
        
        Public Sub SetTalents1Null()
            Me(Me.tablegetAllCensus.Talents1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsGalraRenGraduate1Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.GalraRenGraduate1Column)
        End Function
        
        Public Sub SetGalraRenGraduate1Null()
            Me(Me.tablegetAllCensus.GalraRenGraduate1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsGraduateDate1Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.GraduateDate1Column)
        End Function
        
        Public Sub SetGraduateDate1Null()
            Me(Me.tablegetAllCensus.GraduateDate1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsMaritalStatus1Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.MaritalStatus1Column)
        End Function
        
        Public Sub SetMaritalStatus1Null()
            Me(Me.tablegetAllCensus.MaritalStatus1Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsFName2Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.FName2Column)
        End Function
        
        Public Sub SetFName2Null()
            Me(Me.tablegetAllCensus.FName2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsMaidenNameNull() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.MaidenNameColumn)
        End Function
        
        Public Sub SetMaidenNameNull()
            Me(Me.tablegetAllCensus.MaidenNameColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsAddress2Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.Address2Column)
        End Function
        
        Public Sub SetAddress2Null()
            Me(Me.tablegetAllCensus.Address2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsPhone2Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.Phone2Column)
        End Function
        
        Public Sub SetPhone2Null()
            Me(Me.tablegetAllCensus.Phone2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsEmail2Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.Email2Column)
        End Function
        
        Public Sub SetEmail2Null()
            Me(Me.tablegetAllCensus.Email2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsTalents2Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.Talents2Column)
        End Function
        
        Public Sub SetTalents2Null()
            Me(Me.tablegetAllCensus.Talents2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsGalraRenGraduate2Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.GalraRenGraduate2Column)
        End Function
        
        Public Sub SetGalraRenGraduate2Null()
            Me(Me.tablegetAllCensus.GalraRenGraduate2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsGraduateDate2Null() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.GraduateDate2Column)
        End Function
        
        Public Sub SetGraduateDate2Null()
            Me(Me.tablegetAllCensus.GraduateDate2Column) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsReasonToLeaveNull() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.ReasonToLeaveColumn)
        End Function
        
        Public Sub SetReasonToLeaveNull()
            Me(Me.tablegetAllCensus.ReasonToLeaveColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsIPNull() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.IPColumn)
        End Function
        
        Public Sub SetIPNull()
            Me(Me.tablegetAllCensus.IPColumn) = Global.System.Convert.DBNull
        End Sub
        
        ''' <summary>
        ''' Null-test and null-set pairs exist for every column except ID and IsArchive, the two
        ''' with non-null rules.
        ''' </summary>
        Public Function IsPostDateNull() As Boolean
            Return Me.IsNull(Me.tablegetAllCensus.PostDateColumn)
        End Function
        
        Public Sub SetPostDateNull()
            Me(Me.tablegetAllCensus.PostDateColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class getAllCensusRowChangeEvent
        Inherits Global.System.EventArgs
        
        ''' <summary>
        ''' Row and action are set once in the constructor; the class exposes them only through
        ''' read-only properties.
        ''' </summary>
        Private eventRow As getAllCensusRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        ''' <summary>
        ''' Built by the table's OnRow overrides from the base event's row, cast to the typed row,
        ''' and its action.
        ''' </summary>
        Public Sub New(ByVal row As getAllCensusRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        Public ReadOnly Property Row() As getAllCensusRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                ' Reports which change happened, for example Add, Change or Delete, as passed on
                ' from the base event.
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class
