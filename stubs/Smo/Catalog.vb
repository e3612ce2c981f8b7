' Stand-in for SQL Server (SMO): reads a server's objects from the XML catalog file <ServerInstance>.xml.
Imports System.Globalization
Imports System.IO
Imports Microsoft.SqlServer.Management.Common

Namespace Microsoft.SqlServer.Management.Smo

    ''' <summary>One catalog element: its kind, key attributes, typed property bag and child elements.</summary>
    Friend Class CatalogNode
        Private Shared ReadOnly KeyAttributes As String() = {"Name", "Schema", "Password"}
        Friend Kind As String
        Friend Parent As CatalogNode
        Friend Attributes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Friend Bag As New List(Of [Property])
        Friend Children As New List(Of CatalogNode)
        Friend Wrapper As SqlSmoObject

        Friend Sub New(kind As String, parent As CatalogNode)
            Me.Kind = kind
            Me.Parent = parent
        End Sub

        Friend Sub New(element As XmlElement, parent As CatalogNode)
            Me.New(element.LocalName, parent)
            For Each attribute As XmlAttribute In element.Attributes
                Attributes(attribute.Name) = attribute.Value
                If Not KeyAttributes.Contains(attribute.Name) Then Bag.Add(New [Property](attribute.Name, Typed(attribute.Value)))
            Next
            For Each child In element.ChildNodes.OfType(Of XmlElement)()
                If child.LocalName = "Text" Then
                    Bag.Add(New [Property]("Text", child.InnerText.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)))
                Else
                    Children.Add(New CatalogNode(child, Me))
                End If
            Next
        End Sub

        ''' <summary>Gives a catalog text its value type: Boolean, Int32, Int64, Double, DateTime, Guid or String.</summary>
        Private Shared Function Typed(text As String) As Object
            Dim invariant = CultureInfo.InvariantCulture
            Dim int32Value As Integer, int64Value As Long, doubleValue As Double, dateValue As DateTime, guidValue As Guid
            If String.Equals(text, "True", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(text, "False", StringComparison.OrdinalIgnoreCase) Then Return Boolean.Parse(text)
            If Integer.TryParse(text, NumberStyles.AllowLeadingSign, invariant, int32Value) Then Return int32Value
            If Long.TryParse(text, NumberStyles.AllowLeadingSign, invariant, int64Value) Then Return int64Value
            If text.Contains(".") AndAlso Double.TryParse(text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, invariant, doubleValue) Then Return doubleValue
            If DateTime.TryParseExact(text, "yyyy-MM-ddTHH:mm:ss", invariant, DateTimeStyles.None, dateValue) Then Return dateValue
            If text.Length = 36 AndAlso Guid.TryParse(text, guidValue) Then Return guidValue
            Return text
        End Function

        Friend Property Name As String
            Get
                Return Attr("Name")
            End Get
            Set(value As String)
                Attributes("Name") = value
            End Set
        End Property

        Friend Function Attr(attributeName As String) As String
            Dim text As String = Nothing
            Attributes.TryGetValue(attributeName, text)
            Return text
        End Function

        Friend Function Value(propertyName As String) As Object
            Dim found = Bag.Find(Function(p) String.Equals(p.Name, propertyName, StringComparison.OrdinalIgnoreCase))
            Return If(found Is Nothing, Nothing, found.Value)
        End Function

        Friend Function Bool(propertyName As String) As Boolean
            Return CBool(If(Value(propertyName), False))
        End Function

        Friend Function Int(propertyName As String) As Integer
            Return CInt(If(Value(propertyName), 0))
        End Function

        Friend Function Str(propertyName As String) As String
            Return Convert.ToString(Value(propertyName), CultureInfo.InvariantCulture)
        End Function

        Friend Function Kids(childKind As String) As IEnumerable(Of CatalogNode)
            Return Children.Where(Function(c) c.Kind = childKind)
        End Function

        Friend Function One(childKind As String) As CatalogNode
            Return Kids(childKind).FirstOrDefault()
        End Function

        Friend Function Ancestor(ancestorKind As String) As CatalogNode
            Dim node = Me
            Do Until node Is Nothing OrElse node.Kind = ancestorKind
                node = node.Parent
            Loop
            Return node
        End Function

        Friend Function Descendants() As IEnumerable(Of CatalogNode)
            Return Children.SelectMany(Function(c) {c}.Concat(c.Descendants()))
        End Function

        Friend Function UrnValue() As String
            Dim segment = Kind
            If Name IsNot Nothing Then segment &= "[@Name='" & Name.Replace("'", "''") & "'" & If(Attr("Schema") Is Nothing, "", " and @Schema='" & Attr("Schema").Replace("'", "''") & "'") & "]"
            Return If(Parent Is Nothing, "", Parent.UrnValue() & "/") & segment
        End Function

        ''' <summary>The one SMO object that stands for this element; parameters of functions are UserDefinedFunctionParameter.</summary>
        Friend Function Wrap() As SqlSmoObject
            If Wrapper Is Nothing Then
                Dim typeName = If(Kind = "Parameter", "UserDefinedFunctionParameter", Kind)
                SqlSmoObject.HandOver(Me)
                Activator.CreateInstance(GetType(CatalogNode).Assembly.GetType("Microsoft.SqlServer.Management.Smo." & typeName, True))
            End If
            Return Wrapper
        End Function

        ''' <summary>The catalog element this dependency link points to: a sibling object of the same database.</summary>
        Friend Function Target() As CatalogNode
            Return Ancestor("Database").Children.FirstOrDefault(Function(c) String.Equals(c.Name, Name, StringComparison.OrdinalIgnoreCase) AndAlso
                (Attr("Schema") Is Nothing OrElse String.Equals(c.Attr("Schema"), Attr("Schema"), StringComparison.OrdinalIgnoreCase)) AndAlso
                (Attr("Kind") Is Nothing OrElse c.Kind = Attr("Kind")))
        End Function
    End Class

    ''' <summary>Finds, loads and signs in to the catalog files.</summary>
    Friend Module Catalog
        Friend Function Folder() As String
            Dim configured = Environment.GetEnvironmentVariable("SMO_CATALOG_DIR")
            If String.IsNullOrEmpty(configured) Then Return Path.Combine(Path.GetDirectoryName(GetType(Catalog).Assembly.Location), "catalog")
            Return configured
        End Function

        Friend Function ServerFiles() As String()
            If Not Directory.Exists(Folder()) Then Return New String() {}
            Return Directory.GetFiles(Folder(), "*.xml").OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToArray()
        End Function

        Friend Function Load(serverInstance As String) As CatalogNode
            ' The server name must equal a catalog file name, ignoring case. So '.', '(local)' and
            ' 'localhost' are different servers here, whereas SQL Server clients treat all three
            ' as the local default instance.
            Dim file = ServerFiles().FirstOrDefault(Function(f) String.Equals(Path.GetFileNameWithoutExtension(f), serverInstance, StringComparison.OrdinalIgnoreCase))
            If file Is Nothing Then Return Nothing
            Dim document As New XmlDocument
            document.Load(file)
            Return New CatalogNode(document.DocumentElement, Nothing)
        End Function

        ''' <summary>Signs in as SQL Server would: Windows authentication needs the server only, SQL Server authentication an enabled login with that password.</summary>
        Friend Sub Open(serverInstance As String, loginSecure As Boolean, login As String, password As String)
            ' Windows authentication succeeds here for any server that has a catalog file, without
            ' checking the current Windows account. SQL Server refuses a Windows login that has
            ' not been granted access.
            Dim server = Load(serverInstance)
            Dim failure As Exception = Nothing
            If server Is Nothing Then
                failure = New Exception("A network-related or instance-specific error occurred while establishing a connection to SQL Server. The server was not found or was not accessible. Verify that the instance name is correct and that SQL Server is configured to allow remote connections.")
            ElseIf Not loginSecure AndAlso Not server.Kids("Login").Any(Function(l) String.Equals(l.Name, login, StringComparison.OrdinalIgnoreCase) AndAlso
                    l.Attr("Password") IsNot Nothing AndAlso l.Attr("Password") = password AndAlso Not l.Bool("IsDisabled")) Then
                failure = New Exception("Login failed for user '" & login & "'.")
            End If
            ' The inner exception is a plain Exception here. When a real connection fails, it
            ' wraps a SqlException that carries SQL Server's error number.
            If failure IsNot Nothing Then Throw New ConnectionFailureException("Failed to connect to server " & serverInstance & ".", failure)
        End Sub
    End Module

End Namespace
