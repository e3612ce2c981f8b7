' Stand-in for SQL Server Management Objects (SMO): base classes, properties, collections, Urn and enumerations.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Microsoft.SqlServer.Management.Smo

    Public MustInherit Class SqlSmoObject
        <ThreadStatic> Friend Shared PendingNode As CatalogNode
        Friend ReadOnly Node As CatalogNode = TakeNode(Me)
        Public ReadOnly Property Properties As PropertyCollection = New PropertyCollection(Node.Bag)
        ''' <summary>
        ''' State is always Existing in this stub, whereas SMO reports Creating, Dropped and other
        ''' states as an object is built or removed.
        ''' </summary>
        Public ReadOnly Property State As SqlSmoState = SqlSmoState.Existing

        ''' <summary>Objects built by the catalog take the element handed over in PendingNode; others get an empty one.</summary>
        Private Shared Function TakeNode(owner As SqlSmoObject) As CatalogNode
            Dim node = If(PendingNode, New CatalogNode(owner.GetType().Name, Nothing))
            PendingNode = Nothing
            node.Wrapper = owner
            Return node
        End Function

        Public ReadOnly Property Urn As Urn
            Get
                Return New Urn(Node.UrnValue()) With {.Node = Node}
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Quote(Node.Name)
        End Function

        ''' <summary>Makes the next object constructed stand for this element.</summary>
        Friend Shared Function HandOver(node As CatalogNode) As CatalogNode
            PendingNode = node
            Return node
        End Function

        Friend Shared Function Quote(name As String) As String
            Return "[" & If(name, "").Replace("]", "]]") & "]"
        End Function

        Friend Function Collect(Of T)(kind As String) As SmoCollection(Of T)
            Return New SmoCollection(Of T)(Node, kind)
        End Function

        Friend Function Strings(names As IEnumerable(Of String)) As StringCollection
            Dim result As New StringCollection
            result.AddRange(names.ToArray())
            Return result
        End Function
    End Class

    Public Class NamedSmoObject
        Inherits SqlSmoObject
        Public ReadOnly Property IsSystemObject As Boolean = Node.Bool("IsSystemObject")
        Public ReadOnly Property ExtendedProperties As New ExtendedPropertyCollection(Node)

        Public Property Name As String
            Get
                Return Node.Name
            End Get
            Set(value As String)
                Node.Name = value
            End Set
        End Property

        Public ReadOnly Property Parent As SqlSmoObject
            Get
                Return Node.Parent?.Wrap()
            End Get
        End Property

        Public Function EnumObjectPermissions() As ObjectPermissionInfo()
            Return PermissionInfo.Read(Node, Function(entry, code) New ObjectPermissionInfo(entry, code))
        End Function

        ''' <summary>The Text up to and including its first AS keyword, and the rest after that line break.</summary>
        Friend Function TextPart(part As String) As String
            Dim match = Regex.Match(Node.Str("Text"), "^(?<TextHeader>.*?\bAS\b)[ \t]*(\r\n)?(?<TextBody>.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Return If(match.Success, match.Groups(part).Value, If(part = "TextBody", Node.Str("Text"), ""))
        End Function
    End Class

    Public Class ScriptSchemaObjectBase
        Inherits NamedSmoObject
        Public ReadOnly Property TextHeader As String = TextPart("TextHeader")
        Public ReadOnly Property TextBody As String = TextPart("TextBody")

        Public Property Schema As String
            Get
                Return Node.Attr("Schema")
            End Get
            Set(value As String)
                Node.Attributes("Schema") = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            If Schema Is Nothing Then Return Name
            Return Quote(Schema) & "." & Quote(Name)
        End Function
    End Class

    Public Class [Property]
        Public ReadOnly Property Name As String
        Public Property Value As Object
        ''' <summary>
        ''' Writable is always True here, whereas SMO reports False for read-only properties.
        ''' </summary>
        Public ReadOnly Property Writable As Boolean = True

        Friend Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub

        Public ReadOnly Property Type As Type
            Get
                ' A property whose value is Nothing reports String as its type here, where SMO
                ' reports the property's declared type.
                Return If(Value Is Nothing, GetType(String), Value.GetType())
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "Name={0}/Type={1}/Writable={2}/Value={3}", Name, Type, Writable, If(Value, "null"))
        End Function
    End Class

    ''' <summary>Base of the catalog collections: a read-only list in SMO order.</summary>
    Public MustInherit Class ReadOnlyCatalogCollection(Of T)
        Implements ICollection, IEnumerable(Of T)
        ''' <summary>
        ''' These collections have no Add or Remove, unlike SMO's object collections, which accept
        ''' new objects through Add.
        ''' </summary>
        Friend ReadOnly Items As List(Of T)

        Friend Sub New(items As IEnumerable(Of T))
            Me.Items = items.ToList()
        End Sub

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return Items(index)
            End Get
        End Property

        Public Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
            CType(Items, ICollection).CopyTo(array, index)
        End Sub

        Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
        Public ReadOnly Property SyncRoot As Object = New Object Implements ICollection.SyncRoot

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class PropertyCollection
        Inherits ReadOnlyCatalogCollection(Of [Property])

        Friend Sub New(bag As IEnumerable(Of [Property]))
            MyBase.New(bag)
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As [Property]
            Get
                Dim found = Items.Find(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New SmoException("Unknown property " & name & ".")
                Return found
            End Get
        End Property

    End Class

    ''' <summary>The objects of one kind under a catalog element: by ID for columns and parameters, otherwise by schema and name.</summary>
    Public Class SmoCollection(Of T)
        Inherits ReadOnlyCatalogCollection(Of T)
        Private Shared ReadOnly Positional As String() = {"Column", "Parameter", "IndexedColumn", "ForeignKeyColumn", "ConfigProperty", "DataFile", "LogFile"}

        Friend Sub New(owner As CatalogNode, kind As String)
            MyBase.New(Ordered(owner, kind).Select(Function(n) CType(CObj(n.Wrap()), T)))
        End Sub

        Private Shared Function Ordered(owner As CatalogNode, kind As String) As IEnumerable(Of CatalogNode)
            If owner Is Nothing Then Return {}
            Dim nodes = owner.Kids(kind)
            If Positional.Contains(kind) Then Return nodes
            Return nodes.OrderBy(Function(n) If(n.Attr("Schema"), ""), StringComparer.InvariantCultureIgnoreCase).ThenBy(Function(n) If(n.Name, ""), StringComparer.InvariantCultureIgnoreCase)
        End Function

        ''' <summary>The object with this name, or Nothing when there is none.</summary>
        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                ' A name matches in any schema, and the first match in schema order wins. SMO's
                ' name indexer looks only in the database's default schema.
                Return Items.FirstOrDefault(Function(o) String.Equals(CType(CObj(o), SqlSmoObject).Node.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(key As Object) As T
            Get
                If TypeOf key Is String Then Return Item(CStr(key))
                Return Item(CInt(key))
            End Get
        End Property
    End Class

    Public Class ExtendedPropertyCollection
        Inherits SmoCollection(Of ExtendedProperty)

        Friend Sub New(owner As CatalogNode)
            MyBase.New(owner, "ExtendedProperty")
        End Sub
    End Class

    Public Class TriggerCollection
        Inherits SmoCollection(Of Trigger)

        Friend Sub New(owner As CatalogNode)
            MyBase.New(owner, "Trigger")
        End Sub
    End Class

    ''' <summary>An object's address: Server[@Name='S']/Database[@Name='D']/Table[@Name='T' and @Schema='dbo'].</summary>
    Public Class Urn
        Private Const Segment As String = "(?<Type>\w+)(\[(?<Filter>(?:[^'\]]|'(?:[^']|'')*')*)\])?"
        Friend Node As CatalogNode
        Public ReadOnly Property Value As String

        Public Sub New(value As String)
            Me.Value = value
        End Sub

        Private Function LastSegment() As Match
            Return Regex.Matches(Value, Segment).Cast(Of Match)().LastOrDefault()
        End Function

        Public ReadOnly Property Type As String
            Get
                Return LastSegment()?.Groups("Type").Value
            End Get
        End Property

        Public Function GetAttribute(attributeName As String) As String
            Dim match = Regex.Match(If(LastSegment()?.Groups("Filter").Value, ""), "@" & attributeName & "='((?:[^']|'')*)'")
            Return If(match.Success, match.Groups(1).Value.Replace("''", "'"), Nothing)
        End Function

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    Public Class SmoException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Only Existing is defined, where SMO also has Pending, Creating, ToBeDropped and Dropped.
    ''' </summary>
    Public Enum SqlSmoState
        Existing = 2
    End Enum

    Public Enum SqlDataType
        None
        BigInt
        Binary
        Bit
        [Char]
        DateTime
        [Decimal]
        Float
        Image
        Int
        Money
        NChar
        NText
        NVarChar
        NVarCharMax
        Real
        SmallDateTime
        SmallInt
        SmallMoney
        Text
        Timestamp
        TinyInt
        UniqueIdentifier
        UserDefinedDataType
        UserDefinedType
        VarBinary
        VarBinaryMax
        VarChar
        VarCharMax
        [Variant]
        Xml
        SysName
        Numeric
    End Enum

    Public Enum IndexKeyType
        None
        DriPrimaryKey
        DriUniqueKey
    End Enum

    Public Enum FileGrowthType
        KB
        Percent
        None = 99
    End Enum

    Public Enum SortOrder
        Name
        Schema
        Type
        Urn
    End Enum

    <Flags> Public Enum DatabaseObjectTypes
        ApplicationRole = 1
        [Default] = 4
        FullTextCatalog = 16
        PartitionFunction = 64
        PartitionScheme = 128
        DatabaseRole = 256
        Rule = 1024
        Schema = 2048
        SqlAssembly = 32768
        StoredProcedure = 65536
        Table = 262144
        User = 524288
        UserDefinedDataType = 2097152
        UserDefinedFunction = 4194304
        View = 16777216
        SymmetricKey = 67108864
    End Enum

End Namespace
