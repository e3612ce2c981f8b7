' Stand-in for SQL Server Management Objects (SMO): permission infos and permission sets read from the catalog's Permission entries.
Imports System.Reflection
Imports System.Text.RegularExpressions

Namespace Microsoft.SqlServer.Management.Smo

    Public Enum PermissionState
        Deny = 68
        Grant = 71
        Revoke = 82
        GrantWithGrant = 87
    End Enum

    Public Enum PrincipalType
        Login
        ServerRole
        User
        DatabaseRole
        ApplicationRole
    End Enum

    ''' <summary>One permission of one catalog Permission entry (Grantee, GranteeType, Grantor, State, Permission="A,B").</summary>
    Public MustInherit Class PermissionInfo
        Public ReadOnly Property Grantee As String
        Public ReadOnly Property GranteeType As PrincipalType
        Public ReadOnly Property Grantor As String
        Public ReadOnly Property PermissionState As PermissionState

        Friend Sub New(entry As CatalogNode)
            Grantee = entry.Attr("Grantee")
            GranteeType = [Enum].Parse(GetType(PrincipalType), entry.Attr("GranteeType"), True)
            Grantor = entry.Attr("Grantor")
            PermissionState = [Enum].Parse(GetType(PermissionState), entry.Attr("State"), True)
        End Sub

        Friend Shared Function Read(Of T)(owner As CatalogNode, create As Func(Of CatalogNode, String, T)) As T()
            Return (From entry In owner.Kids("Permission") From code In entry.Attr("Permission").Split(","c) Select create(entry, code.Trim())).ToArray()
        End Function
    End Class

    Public Class ObjectPermissionInfo
        Inherits PermissionInfo
        Public ReadOnly Property PermissionType As New ObjectPermissionSet

        Friend Sub New(entry As CatalogNode, code As String)
            MyBase.New(entry)
            PermissionType.Add(code)
        End Sub
    End Class

    Public Class DatabasePermissionInfo
        Inherits PermissionInfo
        Public ReadOnly Property PermissionType As New DatabasePermissionSet

        Friend Sub New(entry As CatalogNode, code As String)
            MyBase.New(entry)
            PermissionType.Add(code)
        End Sub
    End Class

    Public Class ServerPermissionInfo
        Inherits PermissionInfo
        Public ReadOnly Property PermissionType As New ServerPermissionSet

        Friend Sub New(entry As CatalogNode, code As String)
            MyBase.New(entry)
            PermissionType.Add(code)
        End Sub
    End Class

    ''' <summary>A set of permission flags; ToString gives their SQL names (TAKE OWNERSHIP, CONNECT SQL ...) joined with ", ".</summary>
    Public MustInherit Class PermissionSetBase
        Friend Sub Add(code As String)
            Dim flag = [GetType]().GetField(code, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If flag Is Nothing Then Throw New SmoException("Unknown permission " & code & " for " & [GetType]().Name & ".")
            flag.SetValue(Me, True)
        End Sub

        Public Overrides Function ToString() As String
            Return String.Join(", ", From flag In [GetType]().GetFields() Where CBool(flag.GetValue(Me)) Select Regex.Replace(flag.Name, "(?<=[a-z])(?=[A-Z])", " ").ToUpperInvariant())
        End Function
    End Class

    Public Class ObjectPermissionSet
        Inherits PermissionSetBase
        ''' <summary>
        ''' These permissions are public Boolean fields here, and Add and ToString find them by
        ''' reflection over fields. SMO's permission sets expose them as properties, so code that
        ''' reflects over properties finds them in SMO but not in this stub.
        ''' </summary>
        Public Alter, Control, Connect, Delete, Execute, Impersonate, Insert, Receive, References, [Select], Send, TakeOwnership, Update, ViewDefinition As Boolean
    End Class

    Public Class DatabasePermissionSet
        Inherits PermissionSetBase
        Public Alter, AlterAnyApplicationRole, AlterAnyAssembly, AlterAnyAsymmetricKey, AlterAnyCertificate, AlterAnyContract,
            AlterAnyDatabaseDdlTrigger, AlterAnyDatabaseEventNotification, AlterAnyDataspace, AlterAnyFulltextCatalog, AlterAnyMessageType,
            AlterAnyRemoteServiceBinding, AlterAnyRole, AlterAnyRoute, AlterAnySchema, AlterAnyService, AlterAnySymmetricKey, AlterAnyUser,
            Authenticate, BackupDatabase, BackupLog, Checkpoint, Connect, ConnectReplication, Control, CreateAggregate, CreateAssembly,
            CreateAsymmetricKey, CreateCertificate, CreateContract, CreateDatabase, CreateDatabaseDdlEventNotification, CreateDefault,
            CreateFulltextCatalog, CreateFunction, CreateMessageType, CreateProcedure, CreateQueue, CreateRemoteServiceBinding, CreateRole,
            CreateRoute, CreateRule, CreateSchema, CreateService, CreateSymmetricKey, CreateSynonym, CreateTable, CreateType, CreateView,
            CreateXmlSchemaCollection, Delete, Execute, Insert, References, [Select], Showplan, SubscribeQueryNotifications, TakeOwnership,
            Update, ViewDatabaseState, ViewDefinition As Boolean
    End Class

    Public Class ServerPermissionSet
        Inherits PermissionSetBase
        Public AdministerBulkOperations, AlterAnyConnection, AlterAnyCredential, AlterAnyDatabase, AlterAnyEndpoint, AlterAnyEventNotification,
            AlterAnyLinkedServer, AlterAnyLogin, AlterResources, AlterServerState, AlterSettings, AlterTrace, AuthenticateServer, ConnectSql,
            ControlServer, CreateAnyDatabase, CreateDdlEventNotification, CreateEndpoint, CreateTraceEventNotification, ExternalAccessAssembly,
            Shutdown, UnsafeAssembly, ViewAnyDatabase, ViewAnyDefinition, ViewServerState As Boolean
    End Class

End Namespace
