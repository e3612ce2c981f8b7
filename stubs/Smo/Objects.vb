' Stand-in for SQL Server Management Objects (SMO): the server and database objects, each a view over its catalog element.
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Management.Common

Namespace Microsoft.SqlServer.Management.Smo

    Public Class Server
        Inherits NamedSmoObject
        Public Shadows ReadOnly Property Properties As New PropertyCollection(Node.Bag.Concat(Node.Children.Where(Function(c) c.Kind = "Information" OrElse c.Kind = "Settings").SelectMany(Function(c) c.Bag)))
        Public ReadOnly Property Information As Information = Node.One("Information")?.Wrap()
        Public ReadOnly Property Settings As Settings = Node.One("Settings")?.Wrap()
        Public ReadOnly Property UserOptions As UserOptions = Node.One("UserOptions")?.Wrap()
        Public ReadOnly Property Configuration As Configuration = Node.One("Configuration")?.Wrap()
        Public ReadOnly Property Databases As SmoCollection(Of Database) = Collect(Of Database)("Database")
        Public ReadOnly Property Logins As SmoCollection(Of Login) = Collect(Of Login)("Login")
        Public ReadOnly Property Roles As SmoCollection(Of ServerRole) = Collect(Of ServerRole)("ServerRole")
        Public ReadOnly Property LinkedServers As SmoCollection(Of LinkedServer) = Collect(Of LinkedServer)("LinkedServer")
        Public ReadOnly Property Credentials As SmoCollection(Of Credential) = Collect(Of Credential)("Credential")
        Public ReadOnly Property BackupDevices As SmoCollection(Of BackupDevice) = Collect(Of BackupDevice)("BackupDevice")
        Public ReadOnly Property Triggers As New TriggerCollection(Node)

        Public Sub New(serverConnection As ServerConnection)
            Me.New(HandOver(Catalog.Load(serverConnection.Connected().ServerInstance)))
        End Sub

        Private Sub New(root As CatalogNode)
        End Sub

        Public Function EnumServerPermissions() As ServerPermissionInfo()
            Return PermissionInfo.Read(Node, Function(entry, code) New ServerPermissionInfo(entry, code))
        End Function

        Public Function EnumProcesses() As DataTable
            ' Returns an empty table with no columns in this stub. SMO's EnumProcesses returns one
            ' row for each process running on the server.
            Return New DataTable("Processes")
        End Function

        ''' <summary>
        ''' Does nothing in this stub and ignores both arguments. In SMO it sets which properties
        ''' are fetched in bulk when objects of the given type are first loaded.
        ''' </summary>
        Public Sub SetDefaultInitFields(typeObject As Type, ParamArray fields As String())
        End Sub
    End Class

    Public Class Information
        Inherits SqlSmoObject
    End Class

    Public Class Settings
        Inherits SqlSmoObject
    End Class

    Public Class UserOptions
        Inherits SqlSmoObject
    End Class

    Public Class DatabaseOptions
        Inherits SqlSmoObject
    End Class

    Public Class Configuration
        Inherits SqlSmoObject
        Public Shadows ReadOnly Property Properties As SmoCollection(Of ConfigProperty) = Collect(Of ConfigProperty)("ConfigProperty")
    End Class

    Public Class ConfigProperty
        Inherits SqlSmoObject
        Public ReadOnly Property DisplayName As String = Node.Str("DisplayName")
        Public ReadOnly Property Description As String = Node.Str("Description")
        Public ReadOnly Property ConfigValue As Integer = Node.Int("ConfigValue")
        Public ReadOnly Property RunValue As Integer = Node.Int("RunValue")
        Public ReadOnly Property Minimum As Integer = Node.Int("Minimum")
        Public ReadOnly Property Maximum As Integer = Node.Int("Maximum")
        Public ReadOnly Property IsAdvanced As Boolean = Node.Bool("IsAdvanced")
        Public ReadOnly Property IsDynamic As Boolean = Node.Bool("IsDynamic")
    End Class

    Public Class Database
        Inherits NamedSmoObject
        Public ReadOnly Property Version As Integer = Node.Int("Version")
        Public ReadOnly Property IsAccessible As Boolean = Node.Bool("IsAccessible")
        Public ReadOnly Property DatabaseOptions As DatabaseOptions = Node.One("DatabaseOptions")?.Wrap()
        Public ReadOnly Property FileGroups As SmoCollection(Of FileGroup) = Collect(Of FileGroup)("FileGroup")
        Public ReadOnly Property LogFiles As SmoCollection(Of LogFile) = Collect(Of LogFile)("LogFile")
        Public ReadOnly Property Tables As SmoCollection(Of Table) = Collect(Of Table)("Table")
        Public ReadOnly Property Views As SmoCollection(Of View) = Collect(Of View)("View")
        Public ReadOnly Property StoredProcedures As SmoCollection(Of StoredProcedure) = Collect(Of StoredProcedure)("StoredProcedure")
        Public ReadOnly Property UserDefinedFunctions As SmoCollection(Of UserDefinedFunction) = Collect(Of UserDefinedFunction)("UserDefinedFunction")
        Public ReadOnly Property Triggers As SmoCollection(Of DatabaseDdlTrigger) = Collect(Of DatabaseDdlTrigger)("DatabaseDdlTrigger")
        Public ReadOnly Property Assemblies As SmoCollection(Of SqlAssembly) = Collect(Of SqlAssembly)("SqlAssembly")
        Public ReadOnly Property UserDefinedDataTypes As SmoCollection(Of UserDefinedDataType) = Collect(Of UserDefinedDataType)("UserDefinedDataType")
        Public ReadOnly Property Rules As SmoCollection(Of Rule) = Collect(Of Rule)("Rule")
        Public ReadOnly Property Defaults As SmoCollection(Of [Default]) = Collect(Of [Default])("Default")
        Public ReadOnly Property FullTextCatalogs As SmoCollection(Of FullTextCatalog) = Collect(Of FullTextCatalog)("FullTextCatalog")
        Public ReadOnly Property PartitionSchemes As SmoCollection(Of PartitionScheme) = Collect(Of PartitionScheme)("PartitionScheme")
        Public ReadOnly Property PartitionFunctions As SmoCollection(Of PartitionFunction) = Collect(Of PartitionFunction)("PartitionFunction")
        Public ReadOnly Property Users As SmoCollection(Of User) = Collect(Of User)("User")
        Public ReadOnly Property ApplicationRoles As SmoCollection(Of ApplicationRole) = Collect(Of ApplicationRole)("ApplicationRole")
        Public ReadOnly Property Roles As SmoCollection(Of DatabaseRole) = Collect(Of DatabaseRole)("DatabaseRole")
        Public ReadOnly Property Schemas As SmoCollection(Of Schema) = Collect(Of Schema)("Schema")
        Public ReadOnly Property SymmetricKeys As SmoCollection(Of SymmetricKey) = Collect(Of SymmetricKey)("SymmetricKey")

        Public Shadows ReadOnly Property Parent As Server
            Get
                Return Node.Parent?.Wrap()
            End Get
        End Property

        ''' <summary>
        ''' Does nothing in this stub, because every value is read once from the loaded catalog.
        ''' SMO's Refresh reloads the object's properties from the server.
        ''' </summary>
        Public Sub Refresh()
        End Sub

        Public Function EnumDatabasePermissions() As DatabasePermissionInfo()
            Return PermissionInfo.Read(Node, Function(entry, code) New DatabasePermissionInfo(entry, code))
        End Function

        ''' <summary>One row (DatabaseObjectTypes, Schema, Name, Urn) per object of the given kinds.</summary>
        Public Function EnumObjects(types As DatabaseObjectTypes, order As SortOrder) As DataTable
            Dim result As New DataTable("EnumObjects")
            For Each column In {"DatabaseObjectTypes", "Schema", "Name", "Urn"}
                result.Columns.Add(column)
            Next
            Dim kind As DatabaseObjectTypes
            Dim nodes = Node.Children.Where(Function(n) [Enum].TryParse(n.Kind, kind) AndAlso (types And kind) = kind)
            For Each n In nodes.OrderBy(Function(o) If(order = SortOrder.Name, o.Name, o.Kind), StringComparer.InvariantCultureIgnoreCase)
                result.Rows.Add(n.Kind, If(n.Attr("Schema"), ""), n.Name, n.UrnValue())
            Next
            Return result
        End Function

        ''' <summary>Answers fn_listextendedproperty queries for the columns of a table or view from the catalog.</summary>
        Public Function ExecuteWithResults(sqlCommand As String) As DataSet
            ' SMO runs any T-SQL batch against the database and returns its result sets. This stub
            ' matches only one query shape: fn_listextendedproperty over the columns of a table or
            ' view, with the schema and object names as quoted literals (doubled quotes allowed).
            ' Any other command throws SmoException.
            Dim query = Regex.Match(sqlCommand, "fn_listextendedproperty\s*\(\s*NULL\s*,\s*'schema'\s*,\s*'((?:[^']|'')*)'\s*,\s*'(table|view)'\s*,\s*'((?:[^']|'')*)'\s*,\s*'column'\s*,\s*default\s*\)", RegexOptions.IgnoreCase)
            If Not query.Success Then Throw New SmoException("ExecuteWithResults failed for Database '" & Name & "'. The catalog answers only fn_listextendedproperty queries on columns.")
            Dim result As New DataTable("Table")
            For Each column In {"objtype", "objname", "name", "value"}
                result.Columns.Add(column, If(column = "value", GetType(Object), GetType(String)))
            Next
            Dim owner = Node.Children.FirstOrDefault(Function(n) String.Equals(n.Kind, query.Groups(2).Value, StringComparison.OrdinalIgnoreCase) AndAlso
                String.Equals(n.Attr("Schema"), query.Groups(1).Value.Replace("''", "'"), StringComparison.OrdinalIgnoreCase) AndAlso
                String.Equals(n.Name, query.Groups(3).Value.Replace("''", "'"), StringComparison.OrdinalIgnoreCase))
            If owner IsNot Nothing Then
                For Each column In owner.Kids("Column")
                    For Each extendedProperty In column.Kids("ExtendedProperty")
                        result.Rows.Add("COLUMN", column.Name, extendedProperty.Name, extendedProperty.Value("Value"))
                    Next
                Next
            End If
            Dim results As New DataSet
            results.Tables.Add(result)
            Return results
        End Function
    End Class

    Public Class FileGroup
        Inherits NamedSmoObject
        Public ReadOnly Property [ReadOnly] As Boolean = Node.Bool("ReadOnly")
        Public ReadOnly Property IsDefault As Boolean = Node.Bool("IsDefault")
        Public ReadOnly Property Files As SmoCollection(Of DataFile) = Collect(Of DataFile)("DataFile")
    End Class

    Public Class DatabaseFile
        Inherits NamedSmoObject
        Public ReadOnly Property Size As Double = CDbl(If(Node.Value("Size"), 0))
        Public ReadOnly Property Growth As Double = CDbl(If(Node.Value("Growth"), 0))
        Public ReadOnly Property GrowthType As FileGrowthType = [Enum].Parse(GetType(FileGrowthType), If(Node.Str("GrowthType"), "None"), True)
    End Class

    Public Class DataFile
        Inherits DatabaseFile
    End Class

    Public Class LogFile
        Inherits DatabaseFile
    End Class

    Public Class Table
        Inherits ScriptSchemaObjectBase
        Public ReadOnly Property Columns As SmoCollection(Of Column) = Collect(Of Column)("Column")
        Public ReadOnly Property Indexes As SmoCollection(Of Index) = Collect(Of Index)("Index")
        Public ReadOnly Property ForeignKeys As SmoCollection(Of ForeignKey) = Collect(Of ForeignKey)("ForeignKey")
        Public ReadOnly Property Checks As SmoCollection(Of Check) = Collect(Of Check)("Check")
        Public ReadOnly Property Triggers As New TriggerCollection(Node)
    End Class

    Public Class View
        Inherits ScriptSchemaObjectBase
        Public ReadOnly Property Columns As SmoCollection(Of Column) = Collect(Of Column)("Column")
        Public ReadOnly Property Indexes As SmoCollection(Of Index) = Collect(Of Index)("Index")
        Public ReadOnly Property Triggers As New TriggerCollection(Node)
    End Class

    Public Class Column
        Inherits NamedSmoObject
        ''' <summary>
        ''' Here the ID is the column's position among its parent's Column entries, counting from 1.
        ''' SMO reports the server's stored column id, which can have gaps after columns are
        ''' dropped.
        ''' </summary>
        Public ReadOnly Property ID As Integer = Node.Parent.Kids("Column").ToList().IndexOf(Node) + 1
        Public ReadOnly Property DataType As New DataType(Node)
        Public ReadOnly Property Computed As Boolean = Node.Bool("Computed")
        Public ReadOnly Property IsFullTextIndexed As Boolean = Node.Bool("IsFullTextIndexed")
        Public ReadOnly Property IsForeignKey As Boolean = Node.Bool("IsForeignKey")
        Public ReadOnly Property Identity As Boolean = Node.Bool("Identity")
        Public ReadOnly Property NotForReplication As Boolean = Node.Bool("NotForReplication")
        Public ReadOnly Property Nullable As Boolean = Node.Bool("Nullable")
        Public ReadOnly Property InPrimaryKey As Boolean = Node.Bool("InPrimaryKey")
        Public ReadOnly Property IsPersisted As Boolean = Node.Bool("IsPersisted")
        Public ReadOnly Property DefaultConstraint As DefaultConstraint = Node.One("DefaultConstraint")?.Wrap()
    End Class

    ''' <summary>The type of a column or parameter, from its DataType, Length, NumericPrecision and NumericScale values.</summary>
    Public Class DataType
        Public ReadOnly Property Name As String
        Public ReadOnly Property MaximumLength As Integer
        Public ReadOnly Property NumericPrecision As Integer
        Public ReadOnly Property NumericScale As Integer
        Public ReadOnly Property SqlDataType As SqlDataType = SqlDataType.UserDefinedDataType

        Friend Sub New(owner As CatalogNode)
            Name = owner.Str("DataType")
            MaximumLength = owner.Int("Length")
            NumericPrecision = owner.Int("NumericPrecision")
            NumericScale = owner.Int("NumericScale")
            Dim known As SqlDataType
            If [Enum].TryParse(If(Name = "sql_variant", "Variant", Name), True, known) AndAlso Not IsNumeric(Name) Then SqlDataType = known
            If MaximumLength = -1 AndAlso [Enum].TryParse(SqlDataType.ToString() & "Max", known) Then SqlDataType = known
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class DefaultConstraint
        Inherits NamedSmoObject
        Public ReadOnly Property Text As String = Node.Str("Text")
    End Class

    Public Class Index
        Inherits NamedSmoObject
        Public ReadOnly Property IsClustered As Boolean = Node.Bool("IsClustered")
        Public ReadOnly Property IsUnique As Boolean = Node.Bool("IsUnique")
        Public ReadOnly Property FillFactor As Integer = Node.Int("FillFactor")
        Public ReadOnly Property IndexKeyType As IndexKeyType = [Enum].Parse(GetType(IndexKeyType), If(Node.Str("IndexKeyType"), "None"), True)
        Public ReadOnly Property IndexedColumns As SmoCollection(Of IndexedColumn) = Collect(Of IndexedColumn)("IndexedColumn")
    End Class

    Public Class IndexedColumn
        Inherits NamedSmoObject
    End Class

    Public Class ForeignKey
        Inherits NamedSmoObject
        Public ReadOnly Property Columns As SmoCollection(Of ForeignKeyColumn) = Collect(Of ForeignKeyColumn)("ForeignKeyColumn")
        Public ReadOnly Property IsChecked As Boolean = Node.Bool("IsChecked")
        Public ReadOnly Property IsEnabled As Boolean = Node.Bool("IsEnabled")
        Public ReadOnly Property NotForReplication As Boolean = Node.Bool("NotForReplication")
    End Class

    Public Class ForeignKeyColumn
        Inherits NamedSmoObject
    End Class

    Public Class Check
        Inherits NamedSmoObject
        Public ReadOnly Property CreateDate As DateTime = CDate(Node.Value("CreateDate"))
        Public ReadOnly Property DateLastModified As DateTime = CDate(Node.Value("DateLastModified"))
        Public ReadOnly Property IsEnabled As Boolean = Node.Bool("IsEnabled")
        Public ReadOnly Property IsChecked As Boolean = Node.Bool("IsChecked")
        Public ReadOnly Property Text As String = Node.Str("Text")
    End Class

    Public Class Trigger
        Inherits NamedSmoObject
        Public ReadOnly Property IsEnabled As Boolean = Node.Bool("IsEnabled")
        Public ReadOnly Property Delete As Boolean = Node.Bool("Delete")
        Public ReadOnly Property Insert As Boolean = Node.Bool("Insert")
        Public ReadOnly Property Update As Boolean = Node.Bool("Update")
        Public ReadOnly Property TextHeader As String = TextPart("TextHeader")
        Public ReadOnly Property TextBody As String = TextPart("TextBody")
    End Class

    Public Class DatabaseDdlTrigger
        Inherits NamedSmoObject
    End Class

    Public Class StoredProcedure
        Inherits ScriptSchemaObjectBase
    End Class

    Public Class UserDefinedFunction
        Inherits ScriptSchemaObjectBase
        Public ReadOnly Property Parameters As SmoCollection(Of UserDefinedFunctionParameter) = Collect(Of UserDefinedFunctionParameter)("Parameter")
    End Class

    Public Class Parameter
        Inherits NamedSmoObject
        Public ReadOnly Property DefaultValue As String = If(Node.Str("DefaultValue"), "")
        Public ReadOnly Property DataType As New DataType(Node)
    End Class

    Public Class UserDefinedFunctionParameter
        Inherits Parameter
    End Class

    Public Class Rule
        Inherits ScriptSchemaObjectBase

        Public Function EnumBoundColumns() As SqlSmoObject()
            Return BoundTo(Me, "Rule", "Column")
        End Function

        ''' <summary>The columns or types whose Default or Rule value names this object.</summary>
        Friend Shared Function BoundTo(bound As NamedSmoObject, binding As String, kind As String) As SqlSmoObject()
            Dim candidates = If(kind = "Column", bound.Node.Parent.Children.SelectMany(Function(o) o.Kids("Column")), bound.Node.Parent.Kids(kind))
            Return candidates.Where(Function(c) String.Equals(c.Str(binding), bound.Name, StringComparison.OrdinalIgnoreCase)).Select(Function(c) c.Wrap()).ToArray()
        End Function
    End Class

    Public Class [Default]
        Inherits ScriptSchemaObjectBase

        Public Function EnumBoundColumns() As SqlSmoObject()
            Return Rule.BoundTo(Me, "Default", "Column")
        End Function

        Public Function EnumBoundDataTypes() As SqlSmoObject()
            Return Rule.BoundTo(Me, "Default", "UserDefinedDataType")
        End Function
    End Class

    Public Class UserDefinedDataType
        Inherits ScriptSchemaObjectBase

        Public Function EnumBoundColumns() As SqlSmoObject()
            Return Rule.BoundTo(Me, "DataType", "Column")
        End Function
    End Class

    Public Class SqlAssembly
        Inherits NamedSmoObject
    End Class

    Public Class User
        Inherits NamedSmoObject
        Public ReadOnly Property DefaultSchema As String = Node.Str("DefaultSchema")

        Public Function EnumRoles() As StringCollection
            Return Strings(Node.Parent.Kids("DatabaseRole").Where(Function(r) r.Kids("Member").Any(Function(m) String.Equals(m.Name, Name, StringComparison.OrdinalIgnoreCase))).Select(Function(r) r.Name))
        End Function

        ''' <summary>The schemas, roles, assemblies and keys this user owns; objects inside a schema belong to the schema.</summary>
        Public Function EnumOwnedObjects() As Urn()
            Return Node.Parent.Children.Where(Function(o) o.Attr("Schema") Is Nothing AndAlso String.Equals(o.Str("Owner"), Name, StringComparison.OrdinalIgnoreCase)).Select(Function(o) o.Wrap().Urn).ToArray()
        End Function
    End Class

    Public Class Login
        Inherits NamedSmoObject

        Public Function ListMembers() As StringCollection
            Return Strings(Node.Parent.Kids("ServerRole").Where(Function(r) r.Kids("Member").Any(Function(m) String.Equals(m.Name, Name, StringComparison.OrdinalIgnoreCase))).Select(Function(r) r.Name))
        End Function

        ''' <summary>The databases with a user for this login, or Nothing when there are none.</summary>
        Public Function EnumDatabaseMappings() As DatabaseMapping()
            Dim mappings = (From database In Node.Parent.Kids("Database") From user In database.Kids("User")
                            Where String.Equals(user.Str("Login"), Name, StringComparison.OrdinalIgnoreCase)
                            Select New DatabaseMapping(database.Name, user.Name)).ToArray()
            Return If(mappings.Length = 0, Nothing, mappings)
        End Function
    End Class

    Public Class DatabaseMapping
        Public ReadOnly Property DBName As String
        Public ReadOnly Property UserName As String

        Friend Sub New(dbName As String, userName As String)
            Me.DBName = dbName
            Me.UserName = userName
        End Sub
    End Class

    Public Class DatabaseRole
        Inherits NamedSmoObject

        Public Function EnumMembers() As StringCollection
            Return Strings(Node.Kids("Member").Select(Function(m) m.Name))
        End Function
    End Class

    Public Class ApplicationRole
        Inherits NamedSmoObject
    End Class

    Public Class ServerRole
        Inherits NamedSmoObject

        Public Function EnumServerRoleMembers() As StringCollection
            Return Strings(Node.Kids("Member").Select(Function(m) m.Name))
        End Function
    End Class

    Public Class Schema
        Inherits NamedSmoObject
        Public ReadOnly Property Owner As String = Node.Str("Owner")

        Public Function EnumOwnedObjects() As Urn()
            Return Node.Parent.Children.Where(Function(o) String.Equals(o.Attr("Schema"), Name, StringComparison.OrdinalIgnoreCase)).Select(Function(o) o.Wrap().Urn).ToArray()
        End Function
    End Class

    Public Class ExtendedProperty
        Inherits NamedSmoObject
        Public ReadOnly Property Value As Object = Node.Value("Value")
    End Class

    Public Class FullTextCatalog
        Inherits NamedSmoObject
    End Class

    Public Class PartitionScheme
        Inherits NamedSmoObject
    End Class

    Public Class PartitionFunction
        Inherits NamedSmoObject
    End Class

    Public Class SymmetricKey
        Inherits NamedSmoObject
    End Class

    Public Class LinkedServer
        Inherits NamedSmoObject
    End Class

    Public Class Credential
        Inherits NamedSmoObject
    End Class

    Public Class BackupDevice
        Inherits NamedSmoObject
    End Class

End Namespace
