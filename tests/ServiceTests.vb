Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports APIHelper
Imports MeadowAPIHelper

''' <summary>Starts the service stand-in on the test address of 002 (port 52779) with a copy of
''' its sample data, for the tests of 002_APIHelper and 003_MeadowAPIHelper.</summary>
Public Class ServiceStandIn
    Implements IDisposable

    ''' <summary>
    ''' Each fixture gets its own folder under the temp directory, named with a fresh Guid in "N"
    ''' form, so check-in logs from separate runs never mix. The initializer runs before the
    ''' constructor body, which relies on the path already being set.
    ''' </summary>
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "blazetoqbd-tests", "service-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Held so Dispose can stop the process that the constructor started.
    ''' </summary>
    Private ReadOnly service As Process

    Public Sub New()
        Directory.CreateDirectory(DataFolder)
        ' Only the .json files are copied. CheckIns later reads checkins.log by name from the same
        ' folder, and that file is not among the copied ones.
        For Each source In Directory.GetFiles(Path.Combine(RepoRoot, "stubs", "data", "service"), "*.json")
            ' File.Copy without overwrite would throw on an existing target; the fresh folder
            ' rules that out.
            File.Copy(source, Path.Combine(DataFolder, Path.GetFileName(source)))
        Next
        ' The refused calls leave their responses open, each holding one of the
        ' connections allowed to a host (2 by default).
        ServicePointManager.DefaultConnectionLimit = 100
        ' The service runs under mono with its own path and the data folder quoted, so spaces in
        ' either survive. The port goes first and the folder second. Redirecting standard output
        ' requires UseShellExecute to be False.
        service = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ServiceStandIn.exe") & """ 52779 """ & DataFolder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Polls for readiness with up to 100 connection attempts 100 ms apart, about ten seconds
        ' in all. The first connection that opens ends the loop.
        For attempt = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", 52779)
                    ' Leaving the loop from inside Using still disposes the client, which closes
                    ' the probe connection.
                    Exit For
                End Using
            Catch ex As SocketException
                ' A refused connection means the service is not listening yet. After the last
                ' attempt the loop simply ends and the constructor returns without raising.
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Reads the whole log on each call, so a test sees every check-in written so far by any test
    ''' sharing this fixture. Checking with Contains keeps assertions independent of order and of
    ''' other tests' entries. File.ReadAllText throws if no log exists yet.
    ''' </summary>
    Public Function CheckIns() As String
        Return File.ReadAllText(Path.Combine(DataFolder, "checkins.log"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Process.Kill throws on a process that has already exited, hence the check.
        If Not service.HasExited Then service.Kill()
    End Sub
End Class

''' <summary>
''' xUnit builds one ServiceStandIn for every class marked with this collection name and hands it to
''' their constructors. It disposes the fixture after the last of their tests and runs those classes
''' one after another rather than in parallel.
''' </summary>
<CollectionDefinition("Service")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of ServiceStandIn)
End Class

''' <summary>002_APIHelper against the vendor portal stand-in.</summary>
<Collection("Service")>
Public Class VendorPortalTests
    Private ReadOnly service As ServiceStandIn

    ''' <summary>
    ''' The shared fixture arrives through the constructor; xUnit makes a new instance of the class
    ''' for each test.
    ''' </summary>
    Public Sub New(service As ServiceStandIn)
        Me.service = service
    End Sub

    <Fact>
    Public Sub CheckInsAreRecordedAndAnsweredCreated()
        ' The first and third calls take the default service address. The second passes the local
        ' address explicitly as its last argument.
        Assert.True(GeneralProductActivity("Green Leaf Dispensary", 310, True, "Green Leaf Main"))
        Assert.True(JalvarelProductActivityCheckIn("Green Leaf Dispensary", 310, 900, False, "u-100", "ex-1", "QuickBooks Online", "Done", "http://localhost:52779"))
        ' An unknown DSN still counts as a successful check-in; the log line checked below records
        ' its connected source as an error text instead.
        Assert.True(TreezProductActivity("NoSuchDSN", 310, True, "Green Leaf East"))
        ' The log holds JSON. Each expected fragment is a property and value pair, written with
        ' the doubled quotes of VB string literals.
        Assert.Contains("""ConnectedEntity"":""Green Leaf Main""", service.CheckIns())
        Assert.Contains("""User_id"":""u-100""", service.CheckIns())
        Assert.Contains("""ConnectedSource"":""Error Connecting to Treez""", service.CheckIns())
        ' No service answering is a failed check-in, not an error.
        Assert.False(GeneralProductActivity("Green Leaf Dispensary", 310, False, "Green Leaf Main", "http://localhost:1"))
    End Sub

    <Fact>
    Public Sub VersionChecksAnswerTheProductsVersion()
        ' A check-in combined with a version check answers code 200, "OK", the product's current
        ' version and CheckedIn True.
        Dim checkedIn = ZALROVIOProductActivityWithVersionCheck("Green Leaf Dispensary", 310, True, "Green Leaf Main")
        Assert.Equal(200, checkedIn.Code)
        Assert.Equal("OK", checkedIn.Message)
        Assert.Equal("3.2.0.0", checkedIn.CurrentVersion)
        Assert.True(checkedIn.CheckedIn)
        ' Product 311 called with an empty entity name is expected to report a critical update
        ' without recording a check-in.
        Dim version = ZALROVIOVersionCheck("Green Leaf Dispensary", 311, False, "", "http://localhost:52779")
        Assert.True(version.CriticalUpdate)
        Assert.False(version.CheckedIn)
        ' An HTTP failure is reported, not thrown: Code becomes -1 and the message carries the 404
        ' status.
        Dim unknown = ZALROVIOVersionCheck("Green Leaf Dispensary", 999, True)
        Assert.Equal(-1, unknown.Code)
        Assert.Contains("404", unknown.Message)
    End Sub

    <Fact>
    Public Sub AppConnectionsByProductAndEnvironment()
        ' Client IDs differ by product and by kind of connection. A third True argument picks the
        ' test client for the same product.
        Assert.Equal("prod-client-310", QBOApplicationConnection(310, True).ClientID)
        Assert.Equal("test-client-310", QBOApplicationConnection(310, True, True).ClientID)
        Assert.Equal("xero-client-310", XeroApplicationConnection(310, True).ClientID)
        Assert.Equal("jalvarel-client-900", JalvarelQBOApplicationConnection(900, True).ClientID)
        ' An unknown product yields a connection object whose ClientID is Nothing rather than an
        ' exception.
        Assert.Null(QBOApplicationConnection(999, True).ClientID)
    End Sub

    <Fact>
    Public Sub ProductInfoCustomerListsAndDatasets()
        Assert.Equal("Bills now use the delivery date when asked.", GetProductInfo("310", True).UpdateMessage)
        Assert.Equal(1, GetCustomerQueryList("42", "7", True).Count)
        ' Assert.Equal compares the sequences element by element, so the order in which the
        ' service returns entities matters.
        Assert.Equal({"Green Leaf Main", "Green Leaf East"}, GetAssignedEntityList("42", "310", True).Select(Function(a) a.EntityName))
        Assert.True(GetJalvarelActiveInfo("u-100", True).IsActive)
        Assert.False(GetJalvarelActiveInfo("u-200", True).IsActive)
        Assert.Equal("QuickBooks Online", GetJalvarelProductInfo("900", True).Accounting_Software)
        ' Single fails unless the user has exactly one file.
        Assert.Equal("ex-1", GetJalvarelExtractorInfo("u-100", True).QbFiles.Single().Extractor_id)
        Dim excel = ExcelLocByName("blaze", "Orders.xlsx", "Orders", "Order Date", True).ExcelMap
        Assert.Equal(2, excel.HeaderRow)
        Assert.Equal({"Order Date", "Grand Total"}, ExcelLocList("blaze", "Orders.xlsx", isTestURL:=True).ExcelMapList.Select(Function(m) m.Name))
        Assert.Equal(Guid.Parse("0f8fad5b-d9cb-469f-a165-70867728950e"), TreezDatasetByName("Sales", True).TreezDataset.Id)
        Assert.Equal(2, TreezDatasetList(True).TreezDatasetList.Count)
        ' As with the version check, an unknown name comes back as a Nothing dataset with the 404
        ' status in Message.
        Dim unknown = TreezDatasetByName("Nothing", True)
        Assert.Null(unknown.TreezDataset)
        Assert.Contains("404", unknown.Message)
    End Sub

    <Fact>
    Public Sub LicenceCallsAreRefusedAndReturnTheirDefaults()
        ' Each refused licence call falls back to a default. The login gets code -1 and zero
        ' licences, the list comes back empty, and registering or unregistering returns False.
        Dim login = ZALROVIOProductLogin("owner", "secret", 310, False, True)
        Assert.Equal(-1, login.Code)
        Assert.Equal(0, login.MaxDatabaseLicense)
        Assert.Empty(GetRegisteredItemList("42", "310", "Database", True))
        Dim item As New CheckinClass.CustomerProductRegisteredItem With {.Customer_id = 42, .Product_id = 310, .LicenseType = "Database"}
        Assert.False(RegisterItem(item, True))
        Assert.False(UnRegisterItem(item, True))
    End Sub
End Class

''' <summary>003_MeadowAPIHelper against the Meadow stand-in.</summary>
<Collection("Service")>
Public Class MeadowTests
    ''' <summary>
    ''' A fresh client is made per test, because xUnit creates the class anew for each one. The base
    ''' address ends with a slash.
    ''' </summary>
    Private ReadOnly meadow As New MeadowAPI("green-leaf-client-key", False, "http://localhost:52779/")

    Public Sub New(service As ServiceStandIn)
    End Sub

    <Fact>
    Public Sub ConnectionNeedsTheKeysAndTheOrganizationId()
        ' A connection counts as valid only with the right client key and an organization ID the
        ' service knows. An unknown ID gives Nothing from GetOrganization.
        Assert.True(meadow.isValidMeadowAPIConnection("4321"))
        Assert.Equal("Green Leaf Meadow", meadow.GetOrganization("4321").name)
        Assert.Null(meadow.GetOrganization("1234"))
        Assert.False(New MeadowAPI("wrong-client-key", False, "http://localhost:52779/").isValidMeadowAPIConnection("4321"))
        ' With the correct key, setting the second constructor argument to True still connects.
        Assert.True(New MeadowAPI("green-leaf-client-key", True, "http://localhost:52779/").isValidMeadowAPIConnection("4321"))
    End Sub

    <Fact>
    Public Sub CustomersInADateWindowAcrossPagesAndById()
        Assert.Equal({501, 502, 503}, meadow.GetCustomers(#12/15/2026#, #12/14/2026#).Select(Function(c) c.id))
        ' Dates in either order give the same window; numDays counts back from the start date.
        Assert.Equal({502, 503, 504}, meadow.GetCustomers(#12/12/2026#, #12/14/2026#).Select(Function(c) c.id))
        ' Two days back from the start date gives the same customers as the explicit pair of dates
        ' above, so the start date minus numDays marks the window's other end.
        Assert.Equal({502, 503, 504}, meadow.GetCustomers(#12/14/2026#, numDays:=2).Select(Function(c) c.id))
        Assert.Equal("Hart", meadow.GetCustomerById("504").lastName)
        ' An unknown customer comes back as an empty object with id 0, not as Nothing.
        Assert.Equal(0, meadow.GetCustomerById("999").id)
        ' Assert.Throws matches the exact type, so a refused key must raise a plain Exception, not
        ' a subclass.
        Assert.Throws(Of Exception)(Function() New MeadowAPI("wrong-client-key", False, "http://localhost:52779/").GetCustomers(#12/15/2026#, #12/10/2026#))
    End Sub

    <Fact>
    Public Sub OrdersInADateWindowAndById()
        ' With only a start date, the list holds two orders.
        Assert.Equal({"o-9002", "o-9003"}, meadow.GetOrders(#12/14/2026#).Select(Function(o) o.id))
        Assert.Equal({"o-9001", "o-9002", "o-9003", "o-9004"}, meadow.GetOrders(#12/15/2026#, #12/12/2026#).Select(Function(o) o.id))
        Assert.Equal("Di Hart", meadow.GetOrderById("o-9004").customerName)
        ' o-9005, placed on 12/15 and not yet fulfilled, is left out of the list above but found by its id.
        Assert.Equal("open", meadow.GetOrderById("o-9005").status)
        ' Unlike GetCustomerById, an unknown order ID throws a plain Exception.
        Assert.Throws(Of Exception)(Function() meadow.GetOrderById("o-0000"))
    End Sub

    <Fact>
    Public Sub ReturnsInADateWindow()
        Dim returns = meadow.GetReturns(#12/13/2026#, #12/14/2026#)
        Assert.Equal({302}, returns.Select(Function(r) r.id))
        ' The equality needs the returned createdAt to carry no time of day, since the expected
        ' literal is midnight.
        Assert.Equal(#12/13/2026#, returns(0).createdAt)
    End Sub

    <Fact>
    Public Sub PurchaseOrdersInADateWindow()
        Assert.Equal({801, 802}, meadow.GetPurchaseOrders(#12/15/2026#, #12/11/2026#).Select(Function(p) p.id))
        ' A window with no purchase orders gives an empty collection, not Nothing.
        Assert.Empty(meadow.GetPurchaseOrders(#12/14/2026#, #12/12/2026#))
    End Sub

    <Fact>
    Public Sub ProductsAll()
        Assert.Equal({"Blue Dream 3.5g", "OG Kush 1g", "Gummies 100mg"}, meadow.GetProducts().Select(Function(p) p.name))
    End Sub
End Class
