' Exports objects of the Sales database through Export and checks the HTML for the sections and
' values each kind of object should print. Exported adds the Databases and Sales captions in front
' of the given path and checks that no error was logged and a table of contents came out. Tests
' that change an object kind's options or a catalog value on the shared objects put it back in
' Finally, saving options again so options.xml matches. The last test also refreshes
' Session.Main's tree and checks how several kinds share pages.
Imports SQLServerPrint2005

''' <summary>
''' Tables, views and programmable objects of the example catalog's Sales database, ticked in the
''' tree and exported to HTML by a trial copy; each object's sections are read back from the file.
''' </summary>
Public Class ObjectOutputTests
    ''' <summary>
    ''' The HTML is entity-decoded so apostrophes and angle brackets in printed text match the plain
    ''' strings the tests look for, such as "customer's name".
    ''' </summary>
    Private Shared Function Exported(ByVal ParamArray captions() As String) As String
        Errors.Clear()
        Dim html As String = Net.WebUtility.HtmlDecode(Export({"Databases", "Sales"}.Concat(captions).ToArray))
        Assert.Empty(Errors)
        Assert.Contains("Table of Contents", html)
        Return html
    End Function

    ''' <summary>
    ''' Each row gives the tree path below Sales, "|"-separated strings that must all appear,
    ''' optional script fragments looked for in the tag-stripped text, and an optional name that
    ''' must not follow the first "Objects that depend on". With no script the split gives one empty
    ''' string, which Contains always finds.
    ''' </summary>
    <Theory>
    <InlineData("Tables|Sales.Customers", "[Table] in database Sales|Customers who place orders.|Columns|Surrogate key of the customer.|name@domain|Primary Keys|PK_Customers|Foreign Keys|Triggers|trgCustomers_Audit|Script|Indexes|UQ_Customers_Email|Check Constraints|CK_Customers_Email|Dependencies|Objects that depend on Customers|Explicit Permissions|SalesReader [DatabaseRole]|Properties|184 KB|Extended Properties|DataOwner", "CK_Customers_NameCreated|trgCustomers_NoDeleteExisting", "PhoneNumber")>
    <InlineData("Views|Sales.vCustomerOrders", "[View] in database Sales|Orders with their customer's name.|Columns|Customer name, from Sales.Customers.|GBP|Script|Triggers|trgCustomerOrders_Insert|Indexes|Dependencies|usp_GetCustomerOrders|Explicit Permissions|ReportingApp [ApplicationRole]|Properties|Returns View Metadata|Extended Properties|Audience")>
    <InlineData("Views|Reporting.vOrderTotals", "[View] in database Sales|Indexes|IX_vOrderTotals", "IX_vOrderTotalsCustomerIDXX0")>
    <InlineData("Stored Procedures|Sales.usp_GetCustomerOrders", "[StoredProcedure] in database Sales|Lists one customer's orders.|Script|Sales.vCustomerOrders|Properties|Recompile|Extended Properties|J. Smith|Explicit Permissions|EXECUTE|Dependencies|vCustomerOrders")>
    <InlineData("Functions|dbo.fn_OrderTotal", "[UserDefinedFunction] in database Sales|Order total after discount.|Properties|Function Type|Script|ISNULL|Explicit Permissions|VIEW DEFINITION|Dependencies|usp_AddOrder", "years */|/ 100 FROM|00007 END")>
    <InlineData("Functions|System Functions|sys.fn_varbintohexstr", "Properties|Script|Parameters|@prefix|nvarchar(2)|N'0x'|(no default)")>
    <InlineData("Assemblies|SalesClr", "[SqlAssembly] in database Sales|Properties|Assembly Security Level|Extended Properties|SalesClr release 1.2|Explicit Permissions|CONTROL|Dependencies|RegexUtilities")>
    <InlineData("User Defined Types|Amount", "[UserDefinedDataType] in database Sales|Money amounts in pounds and pence.|Properties|PositiveRule|Bound Columns|Balance|[Sales].[Customers]|Explicit Permissions|REFERENCES")>
    <InlineData("Rules|PositiveRule", "[Rule] in database Sales|Amounts may not be negative.|Script|@value|>0<|Dependencies|Objects that depend on PositiveRule|Properties|Owner")>
    <InlineData("Defaults|ZeroDefault", "[Default] in database Sales|Properties|Extended Properties|Release 1.0|Bound Columns|Balance|Bound Data Types|Amount|Script|dbo.ZeroDefault", "AS 0 /* no amount yet */")>
    <InlineData("Database Triggers|trgPreventDropTable", "[DatabaseDdlTrigger] in database Sales|Script|Properties|Extended Properties|CHG-1042", "scripts only */|ROLLBACK")>
    Public Sub Object_PrintsItsSections(ByVal captions As String, ByVal expected As String, Optional ByVal script As String = "", Optional ByVal notDependant As String = "")
        Dim html As String = Exported(captions.Split("|"c))
        For Each text As String In expected.Split("|"c)
            Assert.Contains(text, html)
        Next
        ' A script is printed a character at a time; its runs are read back joined.
        Dim printed As String = Regex.Replace(html, "<[^>]*>|\r?\n", "")
        For Each text As String In script.Split("|"c)
            Assert.Contains(text, printed)
        Next
        ' If that heading is missing, IndexOf gives -1 and Substring throws, failing the test.
        If notDependant <> "" Then Assert.DoesNotContain(notDependant, html.Substring(html.IndexOf("Objects that depend on")))
    End Sub

    <Fact>
    Public Sub DatabaseTrigger_PropertyWithoutValue_PrintsTheOthers()
        ' The catalog objects are shared, so the cleared ExecutionContext value is put back in
        ' Finally; the export must still print the trigger's other properties, such as Quoted
        ' Identifier Status.
        Dim context = g_objServer.Databases("Sales").Triggers("trgPreventDropTable").Properties("ExecutionContext")
        context.Value = Nothing
        Try
            Assert.Contains("Quoted Identifier Status", Exported("Database Triggers", "trgPreventDropTable"))
        Finally
            context.Value = "Caller"
        End Try
    End Sub

    <Fact>
    Public Sub SectionOptions_LeaveOutAndSort()
        ' With keys left out the Primary Keys section goes but Indexes stays, and sorting puts
        ' column Action ahead of AuditID.
        Dim tableOption As stObjectOption = g_objOptions.ObjectOptions("Table")
        tableOption(enDetailLevel.dlPrintKeys) = False
        tableOption(enDetailLevel.dlSortFields) = True
        Try
            Dim html As String = Exported("Tables", "dbo.AuditLog")
            Assert.DoesNotContain("Primary Keys", html)
            Assert.Contains("Indexes", html)
            Assert.True(html.IndexOf(">Action<") < html.IndexOf(">AuditID<"))
            Assert.DoesNotContain("Extended Properties", Exported("Stored Procedures", "Sales.usp_AddOrder"))
        Finally
            tableOption(enDetailLevel.dlPrintKeys) = True
            tableOption(enDetailLevel.dlSortFields) = False
            ' Saved after the reset so options.xml holds the restored values for later tests.
            g_objOptions.SaveOptions()
        End Try
    End Sub

    <Fact>
    Public Sub UnexpandedFolder_PrintsEachObject_OnNewPagesWhenAsked()
        Dim triggerOption As stObjectOption = g_objOptions.ObjectOptions("DatabaseDdlTrigger")
        ' Splits the HTML at each page div and counts the pieces holding a trigger heading: 1 when
        ' both triggers share a page, 2 when each starts its own.
        Dim pages As Func(Of String, Integer) = Function(html) html.Split({"<div class=""page"""}, StringSplitOptions.None).Count(Function(page) page.Contains("[DatabaseDdlTrigger] in database Sales"))
        ' Exporting the folder caption alone prints each trigger it holds.
        Dim together As String = Exported("Database Triggers")
        Assert.Contains("[trgPreventDropTable]", together)
        Assert.Contains("[trgLogSchemaChanges]", together)
        Assert.Contains("CHG-1042", together)
        Assert.Equal(1, pages(together))
        triggerOption(enDetailLevel.dlPrintOnNewPage) = True
        Try
            Assert.Equal(2, pages(Exported("Database Triggers")))
        Finally
            triggerOption(enDetailLevel.dlPrintOnNewPage) = False
            g_objOptions.SaveOptions()
        End Try
        ' A tree refreshed as a user would has its Stored Procedures folder unexpanded again.
        Session.Main.mnuRefresh.PerformClick()
        Dim procedures As String = Exported("Stored Procedures")
        Assert.Contains("[usp_GetCustomerOrders]", procedures)
        Assert.Contains("[usp_AddOrder]", procedures)
        ' With the new-page option off, as given for these kinds, after the first object each follows
        ' on the page in hand: some page holds two of the kind's headings.
        For Each row As String() In From kind In {"SqlAssembly|Databases|Sales|Assemblies", "Default|Databases|Sales|Defaults", "Rule|Databases|Sales|Rules",
                                                    "User|Databases|Sales|Users", "ApplicationRole|Databases|Sales|Application Roles", "DatabaseRole|Databases|Sales|Database Roles", "ServerRole|Server Roles"} Select kind.Split("|"c)
            ' Calls Export directly, so the row's path is used whole (Server Roles is not under
            ' Sales) and Errors is not checked. Splitting a page on ">[Kind]" gives more than two
            ' pieces only when that heading occurs there at least twice; row(0) names the kind if
            ' the check fails.
            Assert.True(Export(row.Skip(1).ToArray).Split({"<div class=""page"""}, StringSplitOptions.None).Any(Function(page) page.Split({">[" & row(0) & "]"}, StringSplitOptions.None).Length > 2), row(0))
        Next
    End Sub
End Class
