' One short example of each library, run against the service stand-in (stubs/ServiceStandIn) on
' its default port 52779: every call prints what came back.
Imports APIHelper
Imports MeadowAPIHelper

Module Examples

    ''' <summary>
    ''' Runs the calls in order and writes one console line for each. No call is wrapped in Try, so
    ''' an exception from any of them ends the run, and the calls after it are skipped.
    ''' </summary>
    Sub Main()
        ' The check-ins and refused calls leave their responses open, and each open response holds
        ' one of the connections allowed to a host (2 by default), so more are allowed here.
        Net.ServicePointManager.DefaultConnectionLimit = 100
        Console.WriteLine("== 002_APIHelper: the vendor portal at its test address")
        Console.WriteLine("Check-in: " & GeneralProductActivity("Green Leaf Dispensary", 310, True, "Green Leaf Main"))
        Console.WriteLine("Treez check-in (no ODBC data source here): " & TreezProductActivity("TreezDSN", 310, True, "Green Leaf Main"))
        Console.WriteLine("Jalvarel check-in: " & JalvarelProductActivityCheckIn("Green Leaf Dispensary", 310, 900, True, "u-100", "ex-1", "QuickBooks Online", "Done"))
        ' The result is held in a variable so that Code, CurrentVersion and CheckedIn all come
        ' from this one call instead of three separate ones.
        Dim activity = ZALROVIOProductActivityWithVersionCheck("Green Leaf Dispensary", 310, True, "Green Leaf Main")
        Console.WriteLine("Check-in with version check: " & activity.Code & " current " & activity.CurrentVersion & ", checked in " & activity.CheckedIn)
        Dim version = ZALROVIOVersionCheck("Green Leaf Dispensary", 311, True)
        Console.WriteLine("Version check: current " & version.CurrentVersion & ", critical " & version.CriticalUpdate)
        Console.WriteLine("QBO connection (test): " & QBOApplicationConnection(310, True, True).ClientID)
        Console.WriteLine("Xero connection: " & XeroApplicationConnection(310, True).Scopes)
        ' Here the product id is passed as the string "310", while the check-in calls above take
        ' it as a number.
        Dim info = GetProductInfo("310", True)
        Console.WriteLine("Product info: " & info.CurrentVersion & " - " & info.UpdateMessage)
        Console.WriteLine("Customer queries: " & GetCustomerQueryList("42", "7", True).Count)
        ' String.Join over the selected names prints them comma-separated; an empty list prints
        ' nothing after the label.
        Console.WriteLine("Assigned entities: " & String.Join(", ", GetAssignedEntityList("42", "310", True).Select(Function(a) a.EntityName)))
        Console.WriteLine("Jalvarel active: " & GetJalvarelActiveInfo("u-100", True).IsActive)
        Console.WriteLine("Jalvarel QBO connection: " & JalvarelQBOApplicationConnection(900, True).ClientID)
        Console.WriteLine("Jalvarel product: " & GetJalvarelProductInfo("900", True).Accounting_Software)
        Console.WriteLine("Jalvarel extractor files: " & String.Join(", ", GetJalvarelExtractorInfo("u-100", True).QbFiles.Select(Function(f) f.Jalvarel_Product_Name)))
        Console.WriteLine("Excel location: " & ExcelLocByName("blaze", "Orders.xlsx", "Orders", "Order Date", True).ExcelMap.HeaderText)
        ' isTestURL is passed by name, so any optional parameters before it keep their defaults.
        Console.WriteLine("Excel locations: " & String.Join(", ", ExcelLocList("blaze", "Orders.xlsx", isTestURL:=True).ExcelMapList.Select(Function(m) m.Name)))
        Console.WriteLine("Dataset: " & TreezDatasetByName("Sales", True).TreezDataset.Id.ToString())
        Console.WriteLine("Datasets: " & String.Join(", ", TreezDatasetList(True).TreezDatasetList.Select(Function(d) d.Name)))
        Console.WriteLine("Login (refused): code " & ZALROVIOProductLogin("owner", "secret", 310, False, True).Code)
        Console.WriteLine("Registered items (refused): " & GetRegisteredItemList("42", "310", "Database", True).Count)
        Dim item As New CheckinClass.CustomerProductRegisteredItem With {.Customer_id = 42, .Product_id = 310, .LicenseType = "Database", .DatabaseName = "GreenLeaf"}
        ' Both calls get the same item object, so the unregister call names the same customer,
        ' product, license type and database as the register call.
        Console.WriteLine("Register item (refused): " & RegisterItem(item, True) & ", unregister: " & UnRegisterItem(item, True))

        Console.WriteLine("== 003_MeadowAPIHelper: Meadow at the stand-in")
        ' Every Meadow call below goes through this one client, so they all use its key and base
        ' address.
        Dim meadow As New MeadowAPI("green-leaf-client-key", False, "http://localhost:52779/")
        Console.WriteLine("Connection to organization 4321: " & meadow.isValidMeadowAPIConnection("4321") & " (" & meadow.GetOrganization("4321").name & ")")
        ' VB date literals read month/day/year. The first literal here is the later day, and
        ' GetPurchaseOrders below takes its dates in the same order, while GetReturns gets the
        ' earlier day first.
        Console.WriteLine("Customers 14-15 Dec: " & String.Join(", ", meadow.GetCustomers(#12/15/2026#, #12/14/2026#).Select(Function(c) c.firstName)))
        Console.WriteLine("Customer 504: " & meadow.GetCustomerById("504").lastName)
        ' A day count replaces the second date here; numDays is named because the positional
        ' parameters between are left out.
        Console.WriteLine("Orders 14-15 Dec: " & String.Join(", ", meadow.GetOrders(#12/15/2026#, numDays:=1).Select(Function(o) o.id)))
        Console.WriteLine("Order o-9004: " & meadow.GetOrderById("o-9004").customerName)
        Console.WriteLine("Returns 13-15 Dec: " & String.Join(", ", meadow.GetReturns(#12/13/2026#, #12/15/2026#).Select(Function(r) r.id)))
        Console.WriteLine("Purchase orders 10-15 Dec: " & String.Join(", ", meadow.GetPurchaseOrders(#12/15/2026#, #12/10/2026#).Select(Function(p) p.id)))
        Console.WriteLine("Products: " & String.Join(", ", meadow.GetProducts().Select(Function(p) p.name)))
    End Sub

End Module
