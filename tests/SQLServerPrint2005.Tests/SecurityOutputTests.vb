' Each test ticks one tree node through Session's Export, which expands the given captions below
' the server, writes that node to HTML and returns the file's text; the test then checks for
' expected texts. AssertHas accepts a text only as the whole content of an element, and it also
' requires that no error report was caught. Errors is shared module state, so the constructor
' empties it. Two tests change shared option objects in g_objOptions and restore them in a Finally
' block, so later tests get the default output.
Imports SQLServerPrint2005

''' <summary>
''' Issue 8: server and database details, logins, server roles, users, schemas and roles exported
''' to HTML from the example catalog.
''' </summary>
Public Class SecurityOutputTests
    Public Sub New()
        ' xUnit creates a new instance for each test, so this runs before every test and drops
        ' reports left in the list by an earlier test.
        Errors.Clear()
    End Sub

    Private Shared Sub AssertHas(ByVal html As String, ByVal ParamArray texts() As String)
        For Each text As String In texts
            ' Encoding first makes the text match its escaped form in the file, and the
            ' surrounding > and < mean that "Sales" is not satisfied by "Sales_Archive1" alone.
            Assert.Contains(">" & Net.WebUtility.HtmlEncode(text) & "<", html)
        Next
        ' UI's timer closes each visible frmError and stores its body in Errors, so an error
        ' during the export fails here instead of hanging the test.
        Assert.Empty(Errors)
    End Sub

    <Fact>
    Public Sub ServerDetails()
        AssertHas(Export("DEVSERVER details"), "Properties", "Information", "Settings", "User Options", "Configuration",
                  "Explicit Permissions", "9.00.3042.00", "max server memory (MB)", "2147483647", "ReportUser [Login]",
                  "Connect SQL", "Shutdown")
    End Sub

    <Fact>
    Public Sub DatabaseDetails()
        AssertHas(Export("Databases", "Sales", "Sales details"), "General", "Miscellaneous", "Files", "File Groups", "Options",
                  "Explicit Permissions", "Mirroring", "Sales_Archive1", "ARCHIVE", "Recovery Model", "ReportUser [User]",
                  "Showplan", "Backup database", "Mirroring Timeout")
        ' A property asked for that is also a database option is printed once in the Options grid.
        Dim properties As Hashtable = g_objOptions.ObjectOptions("Database").Properties
        ' The Hashtable is global option state, so the entry is removed in the Finally block below
        ' even when an assertion fails.
        properties("RecoveryModel") = New stProperty With {.Name = "RecoveryModel", .Output = True}
        Try
            AssertHas(Export("Databases", "Sales", "Sales details"), "Options", "Page Verify", "Recovery Model")
        Finally
            properties.Remove("RecoveryModel")
        End Try
    End Sub

    <Fact>
    Public Sub Login()
        AssertHas(Export("Logins", "SalesApp"), "Server Roles", "dbcreator", "Users Mapped to this Login", "SalesApp",
                  "Database role membership for Sales", "SalesManagers", "Explicit Permissions", "VIEW DEFINITION",
                  "Default Database")
    End Sub

    <Fact>
    Public Sub LoginWithoutMappingOrServerRoles()
        Dim html As String = Export("Logins", "OldBatch")
        AssertHas(html, "Users Mapped to this Login", "None", "Is Disabled")
        ' When a login has no mapped users, the mapping section shows "None" and no per-database
        ' role section is written.
        Assert.DoesNotContain("Database role membership", html)
    End Sub

    <Fact>
    Public Sub LoginUserMappingSwitchedOff()
        Dim options As stObjectOption = g_objOptions.ObjectOptions("Login")
        ' The flag lives in the shared Login options; the Finally block sets it back to True
        ' before SaveOptions is called.
        options(enDetailLevel.dlPrintUserMapping) = False
        Try
            Dim html As String = Export("Logins", "SalesApp")
            AssertHas(html, "Server Roles", "Properties")
            Assert.DoesNotContain("Users Mapped to this Login", html)
        Finally
            options(enDetailLevel.dlPrintUserMapping) = True
            g_objOptions.SaveOptions()
        End Try
    End Sub

    <Fact>
    Public Sub ServerRole()
        AssertHas(Export("Server Roles", "sysadmin"), "Members", "BUILTIN\Administrators", "Properties", "Is Fixed Role")
    End Sub

    <Fact>
    Public Sub User()
        AssertHas(Export("Databases", "Sales", "Users", "SalesApp"), "[User] in database Sales", "Database Role Membership",
                  "SalesReader", "Owned Schemas", "Properties", "Extended Properties", "it-sales@example.com")
    End Sub

    <Fact>
    Public Sub Schema()
        AssertHas(Export("Databases", "Sales", "Schemas", "Sales"), "Owned Objects", "usp_AddOrder", "StoredProcedure",
                  "Explicit Permissions", "SalesReader [DatabaseRole]", "SELECT", "ReportUser [User]", "ALTER", "SalesManagers",
                  "Extended Properties", "Sales operations")
    End Sub

    <Fact>
    Public Sub ApplicationRole()
        AssertHas(Export("Databases", "Sales", "Application Roles", "AuditApp"), "Properties", "Audit", "Extended Properties",
                  "Audit office", "Explicit Permissions", "SalesManagers [DatabaseRole]", "Owned Schemas")
    End Sub

    <Fact>
    Public Sub DatabaseRole()
        AssertHas(Export("Databases", "Sales", "Database Roles", "SalesManagers"), "Properties", "Extended Properties",
                  "Head of sales", "Owned Schemas", "Sales", "Members", "SalesApp", "ReportUser [User]", "TAKE OWNERSHIP")
    End Sub
End Class
