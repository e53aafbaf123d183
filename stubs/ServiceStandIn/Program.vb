' Stand-in for two services that cannot be reached here: the vendor portal's check-in and
' licence service (api/Validation, api/Jalvarel, api/FileMap and api/TreezDataset, also under
' /Web_API/, called by 002_APIHelper) and Meadow's REST service (api/v1, called by
' 003_MeadowAPIHelper). It serves HTTP on 127.0.0.1 (and localhost) at the port given as the first
' argument (default 52779) from the JSON files in the data folder given as the second argument
' (default: the current folder): vendor-portal.json and meadow.json. Check-ins are appended to
' checkins.log in that folder. As a licence server it refuses every licence call.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

Module Program

    Private dataFolder As String

    Sub Main(args As String())
        Dim port As String = If(args.Length > 0, args(0), "52779")
        dataFolder = If(args.Length > 1, args(1), Environment.CurrentDirectory)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Console.WriteLine("Serving " & dataFolder & " on http://127.0.0.1:" & port & "/")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim status As Integer
            Dim body As JToken
            Try
                Dim path As String = context.Request.Url.AbsolutePath.ToLowerInvariant()
                If path.StartsWith("/web_api/") Then path = path.Substring("/web_api".Length)
                If path.StartsWith("/api/v1/") Then
                    body = Meadow(context.Request, path.Substring("/api/v1/".Length), status)
                Else
                    body = VendorPortal(context.Request, path.Substring(1), status)
                End If
            Catch ex As Exception
                status = 500
                body = New JObject From {{"Code", 500}, {"Message", ex.Message}}
            End Try
            Console.WriteLine(context.Request.HttpMethod & " " & context.Request.Url.PathAndQuery & " -> " & status)
            ' Only an answer of 200 has a body: the clients read no other, and an answer with no
            ' body leaves them no unread stream to hold their connection.
            Dim data As Byte() = If(status = 200, Encoding.UTF8.GetBytes(body.ToString()), New Byte() {})
            context.Response.StatusCode = status
            context.Response.KeepAlive = False
            context.Response.ContentType = "application/json"
            context.Response.ContentLength64 = data.Length
            context.Response.OutputStream.Write(data, 0, data.Length)
            context.Response.Close()
        Loop
    End Sub

    Private Function Load(fileName As String) As JObject
        Return JObject.Parse(File.ReadAllText(Path.Combine(dataFolder, fileName)))
    End Function

    Private Function Answer(ByRef status As Integer, code As Integer, message As String) As JObject
        status = code
        Return New JObject From {{"Code", code}, {"Message", message}}
    End Function

    ''' <summary>The entries of a list in the data whose fields match every query value given
    ''' (fields compared as text, in any case); a query value left empty matches all.</summary>
    Private Function Matching(entries As JToken, request As HttpListenerRequest, keys As String()) As List(Of JToken)
        Return entries.Where(Function(entry) keys.All(
            Function(key)
                Dim field As String = key.Split("="c)(1)
                Dim wanted As String = request.QueryString(key.Split("="c)(0))
                Return String.IsNullOrEmpty(wanted) OrElse String.Equals(CStr(entry(field)), wanted, StringComparison.OrdinalIgnoreCase)
            End Function)).ToList()
    End Function

    ''' <summary>The vendor portal: check-ins, version checks, connections, product and customer
    ''' information, Excel locations and datasets. Licence calls are refused.</summary>
    Private Function VendorPortal(request As HttpListenerRequest, route As String, ByRef status As Integer) As JToken
        Dim portal As JObject = Load("vendor-portal.json")
        Dim payload As JObject = Nothing
        If request.HttpMethod = "POST" Then
            Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
                payload = JObject.Parse(reader.ReadToEnd())
            End Using
        End If

        Select Case route
            Case "api/validation/productlogin", "api/validation/getregistereditemlist", "api/validation/registerlicenseitem", "api/validation/unregisterlicenseitem"
                Return Answer(status, 403, "This licence server grants no licence.")
            Case "api/validation/checkin", "api/jalvarel/checkin"
                File.AppendAllText(Path.Combine(dataFolder, "checkins.log"), route & " " & payload.ToString(Newtonsoft.Json.Formatting.None) & Environment.NewLine)
                Return Answer(status, 201, "Created")
            Case "api/validation/checkinwithversioncheck", "api/validation/versioncheck"
                Dim product = portal("products").FirstOrDefault(Function(p) CStr(p("ProdId")) = CStr(payload("ActivityItem")("ProductID")))
                If product Is Nothing Then Return Answer(status, 404, "Not Found")
                If route.EndsWith("checkinwithversioncheck") Then
                    File.AppendAllText(Path.Combine(dataFolder, "checkins.log"), route & " " & payload.ToString(Newtonsoft.Json.Formatting.None) & Environment.NewLine)
                End If
                Dim reply = CType(product.DeepClone(), JObject)
                reply("CheckedIn") = route.EndsWith("checkinwithversioncheck")
                reply("LastConnectionDate") = Date.Now
                status = 200
                Return reply
        End Select

        ' Lookups: the list in the data, the query values and the fields they match, and whether
        ' one entry (or a list) is the answer, possibly wrapped in a response with Code and Message.
        Dim lookups As New Dictionary(Of String, Tuple(Of String, String(), String)) From {
            {"api/validation/getqboappconnection", Tuple.Create("qboConnections", {"id=ProductID", "env=Env"}, "")},
            {"api/validation/getxeroappconnection", Tuple.Create("xeroConnections", {"id=ProductID"}, "")},
            {"api/validation/getproductinfo", Tuple.Create("products", {"prodid=ProdId"}, "")},
            {"api/validation/getcustomerquerylist", Tuple.Create("customerQueries", {"custid=Customer_id", "queryid=Query_id"}, "[]")},
            {"api/validation/getassignedentitylist", Tuple.Create("assignedEntities", {"custid=Customer_id", "productid=Product_id"}, "[]")},
            {"api/jalvarel/getactiveinfo", Tuple.Create("jalvarelActiveInfo", {"userid=UserId"}, "")},
            {"api/jalvarel/getqboappconnection", Tuple.Create("jalvarelQboConnections", {"id=ProductID", "env=Env"}, "")},
            {"api/jalvarel/getproductinfo", Tuple.Create("jalvarelProducts", {"prodid=ProdId"}, "")},
            {"api/jalvarel/getextractorinfo", Tuple.Create("jalvarelExtractors", {"userid=UserId"}, "")},
            {"api/filemap/getexcellocbyname/appid", Tuple.Create("excelMaps", {"appid=AppID", "workbook=Workbook", "worksheet=Worksheet", "column=Name"}, "ExcelMap")},
            {"api/filemap/getexcelloclist/appid", Tuple.Create("excelMaps", {"appid=AppID", "workbook=Workbook", "worksheet=Worksheet", "column=Name"}, "ExcelMapList")},
            {"api/treezdataset/gettreezdatasetbyname", Tuple.Create("treezDatasets", {"datasetname=Name"}, "TreezDataset")},
            {"api/treezdataset/gettreezdatasetlist", Tuple.Create("treezDatasets", New String() {}, "TreezDatasetList")}}
        If Not lookups.ContainsKey(route) Then Return Answer(status, 404, "Not Found")
        Dim lookup = lookups(route)
        Dim found = Matching(portal(lookup.Item1), request, lookup.Item2)
        status = 200
        If lookup.Item3 = "[]" Then Return New JArray(found)
        If lookup.Item3.EndsWith("List") Then Return New JObject From {{"Code", 200}, {"Message", "OK"}, {lookup.Item3, New JArray(found)}}
        If found.Count = 0 OrElse lookup.Item2.Any(Function(key) String.IsNullOrEmpty(request.QueryString(key.Split("="c)(0)))) Then Return Answer(status, 404, "Not Found")
        If lookup.Item3 = "" Then Return found(0)
        Return New JObject From {{"Code", 200}, {"Message", "OK"}, {lookup.Item3, found(0)}}
    End Function

    ''' <summary>
    ''' Meadow: the organization, and customers, orders, returns, purchase orders (newest first, a
    ''' page at a time, from the startingOn date or after the startingAfter id, orders with
    ''' fulfilledOnly=true only those fulfilled; or one by its id as in customers/{id} and
    ''' orders/{id}/detail) and products, for known consumer and client keys only.
    ''' </summary>
    Private Function Meadow(request As HttpListenerRequest, route As String, ByRef status As Integer) As JToken
        Dim meadowData As JObject = Load("meadow.json")
        If Not meadowData("consumerKeys").Values(Of String).Contains(request.Headers("X-Consumer-Key")) OrElse
           CStr(meadowData("clientKey")) <> request.Headers("X-Client-Key") Then
            Return Answer(status, 401, "Unauthorized")
        End If
        status = 200
        Dim tables As New Dictionary(Of String, String) From {
            {"customers", "joinedAt"}, {"orders", "fulfilledAt"}, {"order-returns", "createdAt"}, {"purchase-orders", "createdAt"}}
        Dim parts As String() = route.Split("/"c)
        If route = "organization" Then Return New JObject From {{"data", meadowData("organization")}}
        If route = "products/all" Then Return New JObject From {{"data", meadowData("products")}}
        If Not tables.ContainsKey(parts(0)) Then Return Answer(status, 404, "Not Found")

        Dim dateField As String = tables(parts(0))
        If parts.Length > 1 Then
            Dim record = meadowData(parts(0)).FirstOrDefault(Function(r) CStr(r("id")) = parts(1))
            If record Is Nothing Then Return Answer(status, 404, "Not Found")
            Return New JObject From {{"data", record}}
        End If
        Dim records = meadowData(parts(0)).Where(Function(r) request.QueryString("fulfilledOnly") <> "true" OrElse r(dateField) IsNot Nothing).
            OrderByDescending(Function(r) CDate(r(dateField))).ThenByDescending(Function(r) CStr(r("id"))).ToList()
        If request.QueryString("startingOn") IsNot Nothing Then
            Dim startingOn As Date = Date.Parse(request.QueryString("startingOn"))
            records = records.Where(Function(r) CDate(r(dateField)).Date <= startingOn).ToList()
        ElseIf request.QueryString("startingAfter") IsNot Nothing Then
            records = records.SkipWhile(Function(r) CStr(r("id")) <> request.QueryString("startingAfter")).Skip(1).ToList()
        End If
        Return New JObject From {{"data", New JArray(records.Take(CInt(meadowData("pageSize"))))}}
    End Function

End Module
