' Stand-in for SQL Server connections (SMO ConnectionInfo, SmoApplication, registered servers), SQL-DMO's SQLServer and
' the SQL Server ExceptionMessageBox, all working against the catalog files.
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Management.Smo

Namespace Microsoft.SqlServer.Management.Common

    Public Class ServerConnection
        Public Property ServerInstance As String = "(local)"
        ''' <summary>
        ''' ConnectTimeout is kept but Connect never uses it, unlike SMO, where it limits how long
        ''' the connection attempt waits.
        ''' </summary>
        Public Property ConnectTimeout As Integer = 15
        Public Property LoginSecure As Boolean = True
        Public Property Login As String = ""
        Public Property Password As String = ""
        Private IsOpen As Boolean

        Public Sub Connect()
            Catalog.Open(ServerInstance, LoginSecure, Login, Password)
            IsOpen = True
        End Sub

        Friend Function Connected() As ServerConnection
            If Not IsOpen Then Connect()
            Return Me
        End Function
    End Class

    Public Class ConnectionFailureException
        Inherits Exception

        Public Sub New(message As String, Optional innerException As Exception = Nothing)
            MyBase.New(message, innerException)
        End Sub
    End Class

End Namespace

Namespace Microsoft.SqlServer.Management.Smo

    Public Class SmoApplication
        ''' <summary>One row per catalog file, with the server's name in the Name column.</summary>
        Public Shared Function EnumAvailableSqlServers(localOnly As Boolean) As DataTable
            ' localOnly is ignored, and the table holds only a Name column listing the catalog
            ' files. SMO browses the network and also fills Server, Instance, IsClustered, Version
            ' and IsLocal.
            Dim result As New DataTable("SqlServers")
            result.Columns.Add("Name")
            For Each file In Catalog.ServerFiles()
                result.Rows.Add(Path.GetFileNameWithoutExtension(file))
            Next
            Return result
        End Function

        Public Shared ReadOnly Property SqlServerRegistrations As New RegisteredServers.SqlServerRegistrations
    End Class

End Namespace

Namespace Microsoft.SqlServer.Management.Smo.RegisteredServers

    Public Class RegisteredServer
        Public Property Name As String
    End Class

    Public Class SqlServerRegistrations
        Public Function EnumRegisteredServers() As RegisteredServer()
            ' Returns every catalog server, where SMO returns only the servers the user has
            ' registered.
            Return SmoApplication.EnumAvailableSqlServers(True).Rows.Cast(Of DataRow)().Select(Function(r) New RegisteredServer With {.Name = r("Name")}).ToArray()
        End Function
    End Class

End Namespace

Namespace Microsoft.SqlServer.MessageBox

    Public Class ExceptionMessageBox
        Public Property Message As Exception

        Public Sub New(exception As Exception)
            Message = exception
        End Sub

        ''' <summary>Shows the exception's message, followed by its inner exceptions' messages, in an error dialog.</summary>
        Public Function Show(owner As IWin32Window) As DialogResult
            Dim text = Message.Message
            Dim inner = Message.InnerException
            Do Until inner Is Nothing
                text &= vbCrLf & vbCrLf & "Additional information:" & vbCrLf & inner.Message
                inner = inner.InnerException
            Loop
            Return System.Windows.Forms.MessageBox.Show(owner, text, "SQL Server", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Function
    End Class

End Namespace

Namespace SQLDMO

    Public Class SQLServer
        Public Property LoginTimeout As Integer
        Public Property ODBCPrefix As Boolean
        Public Property LoginSecure As Boolean

        ''' <summary>Signs in as SMO does; like SQL-DMO, refuses a server newer than SQL Server 2008 (version 10).</summary>
        Public Sub Connect(Optional ServerName As Object = Nothing, Optional Login As Object = Nothing, Optional Password As Object = Nothing)
            Catalog.Open(CStr(If(ServerName, "(local)")), LoginSecure, CStr(If(Login, "")), CStr(If(Password, "")))
            If CInt(Catalog.Load(CStr(If(ServerName, "(local)"))).One("Information").Attr("VersionString").Split("."c)(0)) > 10 Then
                Throw New Microsoft.SqlServer.Management.Common.ConnectionFailureException("SQL-DMO signs in to servers up to version 10 only; this server is newer.")
            End If
        End Sub
    End Class

End Namespace
