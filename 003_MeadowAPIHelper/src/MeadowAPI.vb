' Wraps the Meadow REST API on top of HttpWebRequest. Each public method builds a URL from the
' configured host, the fixed api/v1/ prefix and a resource name, then sends a GET with the
' consumer and client keys as headers. Newtonsoft binds the JSON body into the nested classes
' declared at the end of the class. The constructors set all shared state, and no method changes
' it afterwards, so calls may come in any order. The date-ranged list methods page through results
' with a startingAfter cursor, filter each record by calendar day, and stop once they pass the
' older bound.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The nested classes at the end act as namespaces: Customers, Orders, Returns, PurchaseOrders and
''' Products each group the shapes one endpoint returns. Like-named types such as Customer, Lineitem
''' or Tax are therefore different classes depending on their container.
''' </summary>
Public Class MeadowAPI


#Region "Root Objects"
    Private _webServiceDomain As String
    ''' <summary>
    ''' Sent as the X-Client-Key header on every request; only the second constructor gives it a
    ''' caller-supplied value.
    ''' </summary>
    Private _clientKey As String
    Private _sandboxConsumerKey As String
    ''' <summary>
    ''' Sent as the X-Consumer-Key header; when isTestAPI is set it is replaced by the sandbox key,
    ''' so host and key switch together.
    ''' </summary>
    Private _consumerKey As String
    Private _sandboxURL As String
    ''' <summary>
    ''' Host root that BuildTableURL starts from. It ends in '/' so Path.Combine can join the
    ''' version prefix without adding a directory separator of its own.
    ''' </summary>
    Private _baseURL As String
    ''' <summary>
    ''' Version prefix placed between host and resource name; its trailing slash does the same job
    ''' for the resource segment.
    ''' </summary>
    Private _tableURL As String
    ''' <summary>
    ''' Resource segments that are appended after api/v1/; a segment may contain its own slash, as
    ''' the products one does.
    ''' </summary>
    Private _organizationTable As String
    Private _customersTable As String
    Private _ordersTable As String
    Private _returnsTable As String
    Private _purchaseOrdersTable As String
    ''' <summary>
    ''' This is the only table whose host is rewritten; GetProducts does that after building the
    ''' URL.
    ''' </summary>
    Private _productsTable As String
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Targets the production host with the consumer key from the literal below. The client key
    ''' starts as an empty string, and no other member sets it for an instance made this way.
    ''' </summary>
    Public Sub New()
        _sandboxConsumerKey = "YOUR_SANDBOX_CONSUMER_KEY"
        _consumerKey = "YOUR_CONSUMER_KEY"
        _sandboxURL = "https://api-staging.getmeadow.com/"
        _baseURL = "https://api.getmeadow.com/"
        _tableURL = "api/v1/"
        _organizationTable = "organization"
        _customersTable = "customers"
        _ordersTable = "orders"
        _returnsTable = "order-returns"
        _purchaseOrdersTable = "purchase-orders"
        _productsTable = "products/all"
        _clientKey = ""


    End Sub
    ''' <summary>
    ''' Set isTestAPI to send requests to the staging host instead of production. A baseURL (ending
    ''' in "/") sends them to that host instead, such as a service standing in for Meadow.
    ''' </summary>
    Public Sub New(ByVal clientKey As String, Optional ByVal isTestAPI As Boolean = False, Optional ByVal baseURL As String = "")
        _sandboxConsumerKey = "YOUR_SANDBOX_CONSUMER_KEY"
        _consumerKey = "YOUR_CONSUMER_KEY"
        _sandboxURL = "https://api-staging.getmeadow.com/"
        _baseURL = "https://api.getmeadow.com/"
        _tableURL = "api/v1/"
        _organizationTable = "organization"
        _customersTable = "customers"
        _ordersTable = "orders"
        _returnsTable = "order-returns"
        _purchaseOrdersTable = "purchase-orders"
        _productsTable = "products/all"
        _clientKey = clientKey
        ' Staging is applied before the baseURL override. A caller-supplied baseURL therefore
        ' replaces the host but keeps whichever consumer key isTestAPI chose.
        If isTestAPI Then
            _consumerKey = _sandboxConsumerKey
            _baseURL = _sandboxURL
        End If
        ' When baseURL is null or empty, the production or staging host chosen above stays in
        ' place.
        If Not String.IsNullOrEmpty(baseURL) Then _baseURL = baseURL
    End Sub
#End Region


    ''' <summary>
    ''' Joins host, version prefix and resource name with Path.Combine. With the defaults and the
    ''' customers table, the result is the production host followed by api/v1/customers. Callers
    ''' append query strings or extra path segments to this result themselves.
    ''' </summary>
    Private Function BuildTableURL(ByVal apiTableID As String) As String
        Return Path.Combine(Path.Combine(_baseURL, _tableURL), apiTableID)
    End Function


    ''' <summary>
    ''' Reports whether the configured host and keys return the organization numbered meadowOrg. The
    ''' result is True only when GetOrganization returns an object. A thrown error or a Nothing
    ''' result both give False, because the Catch takes every Exception and no error reaches the
    ''' caller.
    ''' </summary>
    Public Function isValidMeadowAPIConnection(ByVal meadowOrg As String) As Boolean
        Dim blnIsValid As Boolean = True

        Try
            Dim objOrganization As MeadowAPI.Organization
            objOrganization = Me.GetOrganization(meadowOrg)
            If objOrganization Is Nothing Then
                blnIsValid = False
            End If

        Catch ex As Exception
            blnIsValid = False
        End Try

        Return blnIsValid
    End Function
    ''' <summary>
    ''' Fetches the organization with one GET whose URL carries no identifier, so the service picks
    ''' the record from the request itself. The record is accepted only when its id equals meadowOrg
    ''' parsed as an integer. Exceptions and id mismatches both return Nothing.
    ''' </summary>
    Public Function GetOrganization(ByVal meadowOrg As String) As MeadowAPI.Organization
        Dim responseDataOrg As New OrganizationRoot
        Dim objOrganization As New Organization
        Dim intMeadowOrgID As Integer = -1

        ' TryParse writes 0 into its target when meadowOrg is not an integer, replacing the -1.
        ' For example, "abc" is compared as 0 and "42" as 42.
        Integer.TryParse(meadowOrg, intMeadowOrgID)

        Try
            Dim apiTableURL = BuildTableURL(_organizationTable)
            Dim request As WebRequest = WebRequest.Create(apiTableURL)
            ' The timeout is 120000 milliseconds, so a stalled request fails after two minutes and
            ' lands in the Catch.
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"
            request.Headers.Add("X-Consumer-Key", _consumerKey)
            request.Headers.Add("X-Client-Key", _clientKey)

            ' GetResponse throws a WebException for error statuses such as 401 or 404, and the
            ' Catch turns that into Nothing. The Select Case below therefore only separates 200
            ' from other success codes.
            Dim response As WebResponse = request.GetResponse()
            ' For http and https URLs, WebRequest.Create makes an HttpWebRequest, so the response
            ' can be treated as an HttpWebResponse to read StatusCode.
            Dim responseStatus As HttpWebResponse = response
            Select Case responseStatus.StatusCode
                Case HttpStatusCode.OK
                    Dim dataStream As Stream = responseStatus.GetResponseStream()

                    Dim reader As StreamReader = New StreamReader(dataStream)

                    Dim responseFromServer As String = reader.ReadToEnd()

                    reader.Close()

                    ' The whole body is already held in a string, so the response is closed before
                    ' parsing starts.
                    response.Close()

                    ' Parsing into a JObject first makes any body that is not a JSON object throw
                    ' here. The object is then turned back into text and bound to
                    ' OrganizationRoot, whose data property holds the record.
                    Dim json As JObject = JObject.Parse(responseFromServer)
                    responseDataOrg = JsonConvert.DeserializeObject(Of OrganizationRoot)(json.ToString())
                    objOrganization = responseDataOrg.data
                    ' A reachable service that returns a different organization still yields
                    ' Nothing, which isValidMeadowAPIConnection reports as False.
                    If objOrganization.id <> intMeadowOrgID Then
                        objOrganization = Nothing
                    End If
            End Select
        Catch ex As Exception
            objOrganization = Nothing
        End Try

        Return objOrganization
    End Function

#Region "Customers"

    ''' <summary>
    ''' Returns customers whose joinedAt date falls between endDate and startDate, both inclusive.
    ''' startDate is the later bound and endDate the earlier one. A failed request throws, so an
    ''' error is not taken for a quiet period.
    ''' </summary>
    Public Function GetCustomers(Optional ByVal startDate? As Date = Nothing, Optional ByVal endDate? As Date = Nothing, Optional ByVal numDays As Integer = 0) As List(Of MeadowAPI.Customers.Customer)
        Dim responseDataCustomer As New Customers.CustomersRoot
        Dim lstCustomers As New List(Of Customers.Customer)
        ' Page cursor. "-1" marks the first request, an id string means fetch the records after
        ' that id, and an empty string ends the loop.
        Dim startingOn = "-1"
        Dim strCustomerURL As String = ""

        Try
            Dim apiTableURL = BuildTableURL(_customersTable)
            Dim dateToCheck As Date

            ' Both bounds are cut to midnight, so every comparison below is by calendar day only.
            If Not startDate.HasValue Then
                startDate = Date.Now.Date
            Else
                startDate = startDate.Value.Date
            End If
            ' Without endDate, the range is the single day startDate, or reaches numDays days
            ' further back. For example, startDate D with numDays 7 gives endDate D-7, an
            ' inclusive range of 8 days. Zero or negative numDays keeps the one-day range, and
            ' numDays is ignored whenever endDate is passed.
            If Not endDate.HasValue Then
                endDate = startDate
                If numDays > 0 Then
                    dateToCheck = endDate.Value
                    dateToCheck = dateToCheck.AddDays(-numDays)
                    endDate = dateToCheck.Date
                End If
            Else
                dateToCheck = endDate.Value.Date
                ' Reversed bounds are swapped so that startDate is the later day from here on;
                ' callers may pass the two dates in either order.
                If dateToCheck > startDate Then
                    Dim tmpDate As Date = startDate.Value
                    startDate = endDate.Value.Date
                    endDate = tmpDate
                End If
            End If


            ' Each pass fetches one page. The first pass asks for records starting on startDate;
            ' later passes ask for records after the last id examined. Paging continues until an
            ' empty page arrives or a record older than endDate is met.
            Do Until String.IsNullOrEmpty(startingOn) = True

                If startingOn = "-1" Then
                    ' The yyyy-MM-dd format sends only the day, matching the time part already
                    ' removed above.
                    strCustomerURL = apiTableURL & "?startingOn=" & startDate.Value.ToString("yyyy-MM-dd")
                Else
                    strCustomerURL = apiTableURL & "?startingAfter=" & startingOn
                End If

                Dim request As WebRequest = WebRequest.Create(strCustomerURL)
                request.Timeout = 120000
                request.Method = "GET"
                request.ContentType = "application/json"
                request.Headers.Add("X-Consumer-Key", _consumerKey)
                request.Headers.Add("X-Client-Key", _clientKey)

                ' Every page is a separate request with its own two-minute timeout. A failure on
                ' any page discards the customers gathered so far and ends in the Catch.
                Dim response As WebResponse = request.GetResponse()

                Dim responseStatus As HttpWebResponse = response

                Select Case responseStatus.StatusCode
                    Case HttpStatusCode.OK
                        Dim dataStream As Stream = responseStatus.GetResponseStream()

                        Dim reader As StreamReader = New StreamReader(dataStream)

                        Dim responseFromServer As String = reader.ReadToEnd()

                        reader.Close()

                        response.Close()

                        Dim json As JObject = JObject.Parse(responseFromServer)
                        responseDataCustomer = JsonConvert.DeserializeObject(Of Customers.CustomersRoot)(json.ToString())

                        ' An empty data list ends paging. A body with no data property makes Count
                        ' throw, which the Catch wraps and rethrows.
                        If responseDataCustomer.data.Count > 0 Then
                            For Each objCustomer As Customers.Customer In responseDataCustomer.data
                                ' Each record is classified by its joinedAt day. Records in range
                                ' are kept; records later than startDate are skipped but still
                                ' move the cursor. The first record earlier than endDate stops
                                ' paging mid-page, which is correct only if the service lists
                                ' customers newest first.
                                If objCustomer.joinedAt.Date <= startDate.Value.Date And objCustomer.joinedAt.Date >= endDate.Value.Date Then
                                    lstCustomers.Add(objCustomer)
                                    ' Each kept or skipped record moves the cursor to its id. The
                                    ' Integer id is converted to a String, so the next request
                                    ' resumes right after that record.
                                    startingOn = objCustomer.id
                                ElseIf objCustomer.joinedAt.Date > startDate.Value.Date Then
                                    startingOn = objCustomer.id
                                ElseIf objCustomer.joinedAt.Date < endDate.Value.Date Then
                                    ' Clearing the cursor ends the Do loop after this page, and
                                    ' leaving the For means any later records on the page are not
                                    ' examined.
                                    startingOn = ""
                                    Exit For
                                End If
                            Next
                        Else
                            startingOn = ""
                        End If
                End Select
            Loop


        Catch ex As Exception
            ' Like the other list methods, a failed request is rethrown, so the caller can tell it
            ' from an empty range.
            lstCustomers = New List(Of Customers.Customer)
            Throw New Exception("Error retriving Meadow Customers", ex)
        End Try

        ' Reached only when paging ended without an error. The list holds every in-range customer
        ' in the order the service sent them.
        Return lstCustomers


    End Function
    ''' <summary>
    ''' Fetches one customer by appending '/' and the id to the customers URL. Unlike the list
    ''' methods, it does not throw: any failure returns a new Customer whose properties are unset,
    ''' so id reads 0 and its strings read Nothing.
    ''' </summary>
    Public Function GetCustomerById(ByVal customerId As String) As Customers.Customer
        Dim responseDataSingleCustomer As New Customers.SingleCustomerRoot
        Dim objCustomer As New Customers.Customer

        Try
            Dim apiTableURL = BuildTableURL(_customersTable)
            apiTableURL = apiTableURL & "/" & customerId


            Dim request As WebRequest = WebRequest.Create(apiTableURL)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"
            request.Headers.Add("X-Consumer-Key", _consumerKey)
            request.Headers.Add("X-Client-Key", _clientKey)

            Dim response As WebResponse = request.GetResponse()

            Dim responseStatus As HttpWebResponse = response

            Select Case responseStatus.StatusCode
                Case HttpStatusCode.OK
                    Dim dataStream As Stream = responseStatus.GetResponseStream()

                    Dim reader As StreamReader = New StreamReader(dataStream)

                    Dim responseFromServer As String = reader.ReadToEnd()

                    reader.Close()

                    response.Close()

                    Dim json As JObject = JObject.Parse(responseFromServer)
                    responseDataSingleCustomer = JsonConvert.DeserializeObject(Of Customers.SingleCustomerRoot)(json.ToString())
                    ' SingleCustomerRoot wraps one object in data, whereas CustomersRoot wraps a
                    ' list.
                    objCustomer = responseDataSingleCustomer.data

            End Select

        Catch ex As Exception
            objCustomer = New Customers.Customer
        End Try


        Return objCustomer
    End Function

#End Region

#Region "Orders"

    ''' <summary>
    ''' Returns fulfilled orders whose fulfillment day, after conversion to local time and a shift
    ''' of timeadjust hours, lies between endDate and startDate inclusive. Bound handling and paging
    ''' work as in GetCustomers, and failures are rethrown wrapped in an Exception.
    ''' </summary>
    Public Function GetOrders(Optional ByVal startDate? As Date = Nothing, Optional ByVal endDate? As Date = Nothing, Optional ByVal numDays As Integer = 0, Optional ByVal timeadjust As Integer = 0) As List(Of MeadowAPI.Orders.Order)
        Dim responseDataOrders As New Orders.OrdersRoot
        Dim lstOrders As New List(Of Orders.Order)
        Dim startingOn = "-1"
        Dim strOrdersURL As String = ""
        Dim dateToCheck As Date

        Try
            Dim apiTableURL = BuildTableURL(_ordersTable)

            ' Same normalisation as GetCustomers: bounds are cut to the day, endDate defaults to
            ' startDate or numDays earlier, and reversed bounds are swapped.
            If Not startDate.HasValue Then
                startDate = Date.Now.Date
            Else
                startDate = startDate.Value.Date
            End If
            If Not endDate.HasValue Then
                endDate = startDate
                If numDays > 0 Then
                    dateToCheck = endDate.Value
                    dateToCheck = dateToCheck.AddDays(-numDays)
                    endDate = dateToCheck.Date
                End If
            Else
                dateToCheck = endDate.Value.Date
                If dateToCheck > startDate Then
                    Dim tmpDate As Date = startDate.Value
                    startDate = endDate.Value.Date
                    endDate = tmpDate
                End If
            End If

            ' This parameter opens the query string once here, so the date and cursor parameters
            ' below join with '&' rather than '?'.
            apiTableURL &= "?fulfilledOnly=true"

            Do Until String.IsNullOrEmpty(startingOn) = True
                If startingOn = "-1" Then
                    strOrdersURL = apiTableURL & "&startingOn=" & startDate.Value.ToString("yyyy-MM-dd")
                Else
                    strOrdersURL = apiTableURL & "&startingAfter=" & startingOn
                End If

                Dim request As WebRequest = WebRequest.Create(strOrdersURL)
                request.Timeout = 120000
                request.Method = "GET"
                request.ContentType = "application/json"
                request.Headers.Add("X-Consumer-Key", _consumerKey)
                request.Headers.Add("X-Client-Key", _clientKey)

                Dim response As WebResponse = request.GetResponse()

                Dim responseStatus As HttpWebResponse = response

                Select Case responseStatus.StatusCode
                    Case HttpStatusCode.OK
                        Dim dataStream As Stream = responseStatus.GetResponseStream()

                        Dim reader As StreamReader = New StreamReader(dataStream)

                        Dim responseFromServer As String = reader.ReadToEnd()

                        reader.Close()

                        response.Close()

                        Dim json As JObject = JObject.Parse(responseFromServer)
                        responseDataOrders = JsonConvert.DeserializeObject(Of Orders.OrdersRoot)(json.ToString())

                        If responseDataOrders.data.Count > 0 Then

                            For Each objOrder As Orders.Order In responseDataOrders.data
                                Dim dteFulfilled As Date


                                ' fulfilledAt is converted to local time, shifted by timeadjust
                                ' hours, then cut to its day. For example, a local 23:30 with
                                ' timeadjust 1 becomes 00:30 and counts toward the next day. An
                                ' order whose fulfilledAt is empty makes Value throw, and the
                                ' Catch then fails the whole call.
                                dteFulfilled = objOrder.fulfilledAt.Value.ToLocalTime().AddHours(timeadjust).Date

                                ' Same three-way test as the customers loop, applied to the
                                ' adjusted fulfillment day. The early stop assumes pages list the
                                ' most recent fulfillment first.
                                If dteFulfilled <= startDate.Value.Date And dteFulfilled >= endDate.Value.Date Then
                                    lstOrders.Add(objOrder)
                                    ' Order ids are already strings, so the cursor takes them
                                    ' unchanged.
                                    startingOn = objOrder.id
                                ElseIf dteFulfilled > startDate.Value.Date Then
                                    startingOn = objOrder.id
                                ElseIf dteFulfilled < endDate.Value.Date Then
                                    startingOn = ""
                                    Exit For
                                End If
                            Next
                        Else
                            startingOn = ""
                        End If
                End Select
            Loop

        Catch ex As Exception
            lstOrders = New List(Of Orders.Order)
            ' The original error is kept as the InnerException, so callers can tell a failed
            ' request from an empty range.
            Throw New Exception("Error retriving Meadow Orders data", ex)
        End Try

        Return lstOrders
    End Function

    ''' <summary>
    ''' Fetches one order with its detail by requesting the orders URL plus '/', the id and
    ''' '/detail'. Unlike GetCustomerById, any failure is rethrown, with the id in the message.
    ''' </summary>
    Public Function GetOrderById(ByVal orderId As String) As Orders.Order
        Dim orderResponse As New Orders.SingleOrderRoot
        Dim objOrder As New Orders.Order

        Try
            Dim apiTableURL = BuildTableURL(_ordersTable)
            apiTableURL = apiTableURL & "/" & orderId & "/detail"


            Dim request As WebRequest = WebRequest.Create(apiTableURL)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"
            request.Headers.Add("X-Consumer-Key", _consumerKey)
            request.Headers.Add("X-Client-Key", _clientKey)

            Dim response As WebResponse = request.GetResponse()

            Dim responseStatus As HttpWebResponse = response

            Select Case responseStatus.StatusCode
                Case HttpStatusCode.OK
                    Dim dataStream As Stream = responseStatus.GetResponseStream()

                    Dim reader As StreamReader = New StreamReader(dataStream)

                    Dim responseFromServer As String = reader.ReadToEnd()

                    reader.Close()

                    response.Close()

                    Dim json As JObject = JObject.Parse(responseFromServer)
                    orderResponse = JsonConvert.DeserializeObject(Of Orders.SingleOrderRoot)(json.ToString())
                    ' SingleOrderRoot.data carries the whole Order, including the line items,
                    ' payments, taxes and embedded returns declared in Orders.
                    objOrder = orderResponse.data
            End Select

        Catch ex As Exception
            objOrder = New Orders.Order
            Throw New Exception("Error retriving Meadow Order ID: " & orderId, ex)
        End Try

        Return objOrder

    End Function
#End Region

#Region "Returns"

    ''' <summary>
    ''' Returns the order returns created between endDate and startDate inclusive, judged by
    ''' creation day in local time shifted by timeAdjust hours. There is no numDays parameter, so an
    ''' omitted endDate always means the single day startDate.
    ''' </summary>
    Public Function GetReturns(Optional ByVal startDate? As Date = Nothing, Optional ByVal endDate? As Date = Nothing, Optional ByVal timeAdjust As Integer = 0) As List(Of MeadowAPI.Returns.[Return])
        Dim responseDataReturns As New Returns.ReturnsRoot
        Dim lstReturns As New List(Of Returns.[Return])
        Dim startingOn = "-1"
        Dim strReturnsURL As String = ""
        Dim dateToCheck As Date

        Try
            Dim apiTableURL = BuildTableURL(_returnsTable)

            If Not startDate.HasValue Then
                startDate = Date.Now.Date
            Else
                startDate = startDate.Value.Date
            End If
            If Not endDate.HasValue Then
                endDate = startDate
            Else
                dateToCheck = endDate.Value.Date
                If dateToCheck > startDate Then
                    Dim tmpDate As Date = startDate.Value
                    startDate = endDate.Value.Date
                    endDate = tmpDate
                End If
            End If

            ' The first request carries no date filter. Paging therefore starts at the head of the
            ' list and walks past every return newer than startDate before it reaches the range.
            Do Until String.IsNullOrEmpty(startingOn) = True
                If startingOn = "-1" Then
                    strReturnsURL = apiTableURL
                Else
                    strReturnsURL = apiTableURL & "?startingAfter=" & startingOn
                End If

                Dim request As WebRequest = WebRequest.Create(strReturnsURL)
                request.Timeout = 120000
                request.Method = "GET"
                request.ContentType = "application/json"
                request.Headers.Add("X-Consumer-Key", _consumerKey)
                request.Headers.Add("X-Client-Key", _clientKey)

                Dim response As WebResponse = request.GetResponse()
                Dim responseStatus As HttpWebResponse = response

                Select Case responseStatus.StatusCode
                    Case HttpStatusCode.OK
                        Dim dataStream As Stream = responseStatus.GetResponseStream()
                        Dim reader As StreamReader = New StreamReader(dataStream)

                        Dim responseFromServer As String = reader.ReadToEnd()
                        reader.Close()
                        response.Close()
                        Dim json As JObject = JObject.Parse(responseFromServer)
                        responseDataReturns = JsonConvert.DeserializeObject(Of Returns.ReturnsRoot)(json.ToString())

                        If responseDataReturns.data.Count > 0 Then

                            For Each objReturn As Returns.[Return] In responseDataReturns.data
                                ' createdAt becomes a local day shifted by timeAdjust hours. For
                                ' example, 01:00 local with timeAdjust -2 becomes 23:00 and counts
                                ' for the previous day.
                                Dim dteCreated As Date = objReturn.createdAt.ToLocalTime.AddHours(timeAdjust).Date
                                If dteCreated <= startDate.Value.Date And dteCreated >= endDate.Value.Date Then
                                    ' Kept returns have createdAt replaced by that adjusted
                                    ' midnight value, so callers see the day that was counted
                                    ' rather than the service's timestamp. Skipped records are
                                    ' left as they came.
                                    objReturn.createdAt = dteCreated
                                    lstReturns.Add(objReturn)
                                    ' Return ids are Integers and are converted to strings for the
                                    ' cursor.
                                    startingOn = objReturn.id
                                ElseIf dteCreated > startDate.Value.Date Then
                                    startingOn = objReturn.id
                                ElseIf dteCreated < endDate.Value.Date Then
                                    startingOn = ""
                                    Exit For
                                End If
                            Next
                        Else
                            startingOn = ""
                        End If
                End Select
            Loop

        Catch ex As Exception
            lstReturns = New List(Of Returns.[Return])
            ' The original error travels as the InnerException, so a failure is not mistaken for a
            ' range with no returns.
            Throw New Exception("Error retriving Meadow Returns", ex)
        End Try

        Return lstReturns
    End Function


#End Region

#Region "Purchase Orders"

    ''' <summary>
    ''' Applies the same range, paging and day test as GetReturns to purchase orders by createdAt.
    ''' </summary>
    Public Function GetPurchaseOrders(Optional ByVal startDate? As Date = Nothing, Optional ByVal endDate? As Date = Nothing, Optional ByVal timeAdjust As Integer = 0) As List(Of MeadowAPI.PurchaseOrders.PurchaseOrder)
        Dim responseDataPurchaseOrders As New PurchaseOrders.PurchaseOrdersRoot
        Dim lstPurchaseOrders As New List(Of PurchaseOrders.PurchaseOrder)
        Dim startingOn = "-1"
        Dim strPurchaseOrdersURL As String = ""
        Dim dateToCheck As Date

        Try
            Dim apiTableURL = BuildTableURL(_purchaseOrdersTable)

            If Not startDate.HasValue Then
                startDate = Date.Now.Date
            Else
                startDate = startDate.Value.Date
            End If
            If Not endDate.HasValue Then
                endDate = startDate
            Else
                dateToCheck = endDate.Value.Date
                If dateToCheck > startDate Then
                    Dim tmpDate As Date = startDate.Value
                    startDate = endDate.Value.Date
                    endDate = tmpDate
                End If
            End If

            ' As in GetReturns, the first page is requested without any date filter, and later
            ' pages follow the cursor.
            Do Until String.IsNullOrEmpty(startingOn) = True
                If startingOn = "-1" Then
                    strPurchaseOrdersURL = apiTableURL
                Else
                    strPurchaseOrdersURL = apiTableURL & "?startingAfter=" & startingOn
                End If

                Dim request As WebRequest = WebRequest.Create(strPurchaseOrdersURL)
                request.Timeout = 120000
                request.Method = "GET"
                request.ContentType = "application/json"
                request.Headers.Add("X-Consumer-Key", _consumerKey)
                request.Headers.Add("X-Client-Key", _clientKey)

                Dim response As WebResponse = request.GetResponse()
                Dim responseStatus As HttpWebResponse = response

                Select Case responseStatus.StatusCode
                    Case HttpStatusCode.OK
                        Dim dataStream As Stream = responseStatus.GetResponseStream()
                        Dim reader As StreamReader = New StreamReader(dataStream)

                        Dim responseFromServer As String = reader.ReadToEnd()
                        reader.Close()
                        response.Close()
                        Dim json As JObject = JObject.Parse(responseFromServer)
                        responseDataPurchaseOrders = JsonConvert.DeserializeObject(Of PurchaseOrders.PurchaseOrdersRoot)(json.ToString())

                        If responseDataPurchaseOrders.data.Count > 0 Then

                            For Each objPO As PurchaseOrders.PurchaseOrder In responseDataPurchaseOrders.data
                                ' The adjusted day is used only for the range test; unlike in
                                ' GetReturns, objPO.createdAt itself is left unchanged.
                                Dim dteCreated As Date = objPO.createdAt.ToLocalTime.AddHours(timeAdjust).Date
                                If dteCreated <= startDate.Value.Date And dteCreated >= endDate.Value.Date Then
                                    lstPurchaseOrders.Add(objPO)
                                    startingOn = objPO.id
                                ElseIf dteCreated > startDate.Value.Date Then
                                    startingOn = objPO.id
                                ElseIf dteCreated < endDate.Value.Date Then
                                    startingOn = ""
                                    Exit For
                                End If
                            Next
                        Else
                            startingOn = ""
                        End If
                End Select
            Loop

        Catch ex As Exception
            lstPurchaseOrders = New List(Of PurchaseOrders.PurchaseOrder)
            ' The original error travels as the InnerException, so a failure is not mistaken for a
            ' range with no purchase orders.
            Throw New Exception("Error retriving Meadow Purchase Orders", ex)
        End Try

        Return lstPurchaseOrders
    End Function


#End Region

#Region "Products"

    ''' <summary>
    ''' Fetches the whole product list in one request, with no paging, date filter or cursor. Only
    ''' the data list of the response is returned; the meta block is bound but dropped.
    ''' </summary>
    Public Function GetProducts() As List(Of MeadowAPI.Products.Product)
        Dim responseDataCustomer As New Products.ProductsRoot
        Dim lstProducts As New List(Of Products.Product)


        Try
            Dim apiTableURL = BuildTableURL(_productsTable)
            ' Products come from a different host. The 'api.' or 'api-' in the host is replaced
            ' with 'daffodil.' or 'daffodil-', so the production and staging hosts each map to a
            ' products host of their own. The api/v1/ path contains neither text and stays intact.
            ' A custom baseURL without either text is used as given, and Replace changes every
            ' occurrence, not only the one in the host.
            apiTableURL = apiTableURL.Replace("api.", "daffodil.")
            apiTableURL = apiTableURL.Replace("api-", "daffodil-")

            Dim request As WebRequest = WebRequest.Create(apiTableURL)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"
            request.Headers.Add("X-Consumer-Key", _consumerKey)
            request.Headers.Add("X-Client-Key", _clientKey)

            Dim response As WebResponse = request.GetResponse()

            Dim responseStatus As HttpWebResponse = response

            Select Case responseStatus.StatusCode
                Case HttpStatusCode.OK
                    Dim dataStream As Stream = responseStatus.GetResponseStream()

                    Dim reader As StreamReader = New StreamReader(dataStream)

                    Dim responseFromServer As String = reader.ReadToEnd()

                    reader.Close()

                    response.Close()

                    Dim json As JObject = JObject.Parse(responseFromServer)
                    responseDataCustomer = JsonConvert.DeserializeObject(Of Products.ProductsRoot)(json.ToString())
                    ' If the body has no data property, Newtonsoft leaves it unset and this
                    ' returns Nothing rather than an empty list.
                    lstProducts = responseDataCustomer.data

            End Select
        Catch ex As Exception
            lstProducts = New List(Of Products.Product)
            Throw New Exception("Error retriving Meadow Products", ex)
        End Try

        Return lstProducts
    End Function
#End Region

    ''' <summary>
    ''' Envelope for the organization endpoint: the record sits under data.
    ''' </summary>
    Public Class OrganizationRoot
        Public Property data As Organization

    End Class

    ''' <summary>
    ''' Within this class only id is read, by GetOrganization's id check; the other properties are
    ''' bound for callers.
    ''' </summary>
    Public Class Organization
        Public Property id As Integer
        Public Property name As String
        Public Property customerEmail As String
        Public Property customerPhone As String
        Public Property hasDelivery As Boolean
        Public Property hasPickup As Boolean
        Public Property state As String
        Public Property licenseNumber As String
        Public Property taxesIncluded As Boolean
        Public Property tz As String

    End Class

    ''' <summary>
    ''' Groups the customer endpoint shapes. Newtonsoft binds JSON properties to these by name,
    ''' ignoring case, so renaming a property stops it from being filled.
    ''' </summary>
    Public Class Customers
        Public Class CustomersRoot
            Public Property data As List(Of Customer)

        End Class

        Public Class SingleCustomerRoot
            Public Property data As Customer

        End Class


        ''' <summary>
        ''' id is an Integer and becomes the paging cursor in GetCustomers. joinedAt is the date
        ''' GetCustomers filters on.
        ''' </summary>
        Public Class Customer
            Public Property id As Integer
            Public Property hashId As String
            Public Property firstName As String
            Public Property lastName As String
            Public Property email As String
            Public Property phone As String
            Public Property joinedAt As Date
            Public Property updatedAt As Date
            Public Property birthday As String
            Public Property sex As String
            Public Property zip As String
            Public Property licenseExpiry As String
            Public Property marketingOptIn As Boolean
            Public Property marketingOptInAt As Date?
            Public Property customerGroups As List(Of String)
            Public Property mostRecentAddress As Mostrecentaddress
            Public Property medicalExpiration As String
        End Class

        Public Class Loyalty
            Public Property pointsAmount As Single
        End Class

        ''' <summary>
        ''' Bound from a customer's mostRecentAddress object, and left as Nothing when the JSON
        ''' omits that object.
        ''' </summary>
        Public Class Mostrecentaddress
            Public Property street1 As String
            Public Property street2 As String
            Public Property city As String
            Public Property state As String
            Public Property postalCode As String
        End Class

    End Class

    ''' <summary>
    ''' Shapes of the orders endpoints. Inside this container the names Customer, Lineitem, Tax and
    ''' Createdby refer to the Orders versions, not the like-named types in Customers or Returns.
    ''' </summary>
    Public Class Orders
        Public Class OrdersRoot
            Public Property data As List(Of Order)

        End Class

        Public Class SingleOrderRoot
            Public Property data As Order

        End Class

        ''' <summary>
        ''' id is a String here, unlike the Integer ids elsewhere, and serves directly as the paging
        ''' cursor. fulfilledAt is nullable, and GetOrders reads its Value for every order on a
        ''' page.
        ''' </summary>
        Public Class Order
            Public Property id As String
            Public Property organizationId As Integer
            Public Property totalPrice As Integer
            Public Property netPrice As Integer
            Public Property createdAt As DateTime
            Public Property packedAt As Date?
            Public Property fulfilledAt As Date?
            Public Property customerGrandTotal As Integer
            Public Property type As String
            Public Property source As String
            Public Property status As String
            Public Property cancelationReason As String
            Public Property cancelAdminId As Createdby
            Public Property canceledAt As Date?
            Public Property taxExempt As Boolean
            Public Property refundTotal As Integer
            Public Property isMedical As Boolean
            Public Property customerName As String
            Public Property deliveryFee As Integer?
            Public Property deliveryFeeDescription As String
            ''' <summary>
            ''' Resolves to Orders.Customer, a smaller shape with a nullable id, not to
            ''' Customers.Customer.
            ''' </summary>
            Public Property customer As Customer
            Public Property placedBy As Createdby
            Public Property fulfilledBy As Createdby
            Public Property adjustments As List(Of Adjustment)
            Public Property credits As List(Of Credit)
            Public Property discounts As List(Of Discount)
            Public Property loyaltyRedemptions As List(Of Loyaltyredemption)
            Public Property lineItems As List(Of Lineitem)
            Public Property payments As List(Of Payment)
            Public Property taxes As List(Of Tax)
            ''' <summary>
            ''' Returns embedded in an order use ReturnOrder, whose line items and taxes are
            ''' ReturnLineitem and ReturnTax, separate from the types in the Returns container.
            ''' </summary>
            Public Property returns As List(Of ReturnOrder)

        End Class

        Public Class Createdby
            Public Property id As Integer?
            Public Property email As String
            Public Property firstName As String
            Public Property lastName As String

        End Class


        Public Class Customer
            Public Property id As Integer?
            Public Property email As String
            Public Property firstName As String
            Public Property lastName As String
            Public Property phone As String
            Public Property hashId As String
            Public Property birthday As String
            Public Property sex As String
            Public Property zip As String
            Public Property licenseExpiry As String
            Public Property medicalExpiration As Date?

        End Class


        Public Class Adjustment
            Public Property amount As Integer
            Public Property description As String
            Public Property isTaxExemption As Boolean?
            Public Property taxId As Integer?

        End Class

        Public Class Credit
            Public Property creditId As Integer?
            Public Property type As String
            Public Property amountUsed As Integer
            Public Property description As String

        End Class

        Public Class Discount
            Public Property discountId As Integer?
            Public Property type As String
            Public Property amount As Decimal?
            Public Property amountUsed As Integer
            Public Property description As String

        End Class


        Public Class Loyaltyredemption
            Public Property type As String
            Public Property description As String
            Public Property pointsRequirement As String
            Public Property pointsAmount As String
            Public Property discountAmount As String
            Public Property amountUsed As Integer
            Public Property productOptionId As Integer?

        End Class

        ''' <summary>
        ''' An order line. fulfillAs holds Fulfilla entries, each with a nested Pkg, and discounts
        ''' reuses the order-level Discount shape.
        ''' </summary>
        Public Class Lineitem
            Public Property id As Integer
            Public Property quantity As Integer
            Public Property productId As Integer?
            Public Property productName As String
            Public Property productUnit As String
            Public Property productStrainType As String
            Public Property optionId As Integer?
            Public Property optionName As String
            Public Property optionAmount As Single
            Public Property optionPrice As Integer
            Public Property optionSalesPrice As Integer?
            Public Property productBrandId As Integer?
            Public Property productBrand As String
            Public Property unitPrice As Integer
            Public Property subtotalPrice As Integer
            Public Property finalPrice As Integer
            ''' <summary>
            ''' The cost fields are declared String, so they keep the service's text and are not
            ''' parsed as numbers.
            ''' </summary>
            Public Property productMovingAverageCostPerUnit As String
            Public Property optionMovingAverageCostPerUnit As String
            Public Property packageLineCost As String
            Public Property fulfillAs As List(Of Fulfilla)
            Public Property primaryCategory As Primarycategory
            Public Property discounts As List(Of Discount)

        End Class

        Public Class Fulfilla
            Public Property pkg As Pkg
            Public Property optionSum As Decimal
            Public Property productOptionId As Integer?
            Public Property quantityFulfilled As String

        End Class


        Public Class Primarycategory
            Public Property id As Integer
            Public Property name As String
            Public Property cannabisType As String

        End Class

        Public Class Pkg
            Public Property unit As String
            Public Property label As String
            Public Property costPerUnit As String

        End Class
        Public Class Payment
            Public Property id As Integer?
            Public Property paymentTypeId As Integer?
            Public Property amount As Integer
            Public Property finalAmount As Integer
            Public Property name As String
            Public Property fee As Integer
            Public Property feePercent As Decimal
            Public Property feeAmount As Integer
            Public Property feeDescription As String

        End Class

        Public Class Tax
            Public Property taxId As Integer?
            Public Property amount As Integer
            Public Property description As String
            Public Property rate As String
            Public Property amountBeforeExemption As Integer
            Public Property amountExempted As Integer
            Public Property included As Boolean
            Public Property exemptable As Boolean
            Public Property tier As String
            Public Property type As String
            Public Property normalRate As String

        End Class

        ''' <summary>
        ''' Mirrors Returns.[Return], but without orderId and with a nullable id, for returns nested
        ''' inside an order detail.
        ''' </summary>
        Public Class ReturnOrder
            Public Property id As Integer?
            Public Property refundType As String
            Public Property refundInitial As Integer
            Public Property refundTotal As Integer
            Public Property creditsTotal As Integer
            Public Property discountsTotal As Integer
            Public Property adjustmentAmount As Integer
            Public Property adjustmentDescription As String
            Public Property paymentTypeName As String
            Public Property loyaltyTotal As Integer
            Public Property voidedAt As Date?
            Public Property voidedReason As String
            Public Property createdAt As Date
            Public Property lineItems As List(Of ReturnLineitem)
            Public Property taxes As List(Of ReturnTax)
            Public Property createdBy As Createdby
            Public Property voidedBy As Createdby

        End Class

        Public Class ReturnLineitem
            Public Property orderLineItemId As Integer?
            Public Property type As String
            Public Property inventoryAction As String
            Public Property quantity As Integer
            Public Property reason As String
            Public Property fulfillAs As List(Of Fulfilla)

        End Class

        Public Class ReturnTax
            Public Property taxId As Integer?
            Public Property amount As Integer
            Public Property description As String
            Public Property refunded As Boolean
            Public Property rate As String
            Public Property included As Boolean
            Public Property exemptable As Boolean
            Public Property type As String
            Public Property tier As String

        End Class

    End Class

    ''' <summary>
    ''' Shapes of the order-returns endpoint. The brackets in [Return] escape the Visual Basic
    ''' keyword so the class can take that name.
    ''' </summary>
    Public Class Returns
        Public Class ReturnsRoot
            Public Property data As List(Of [Return])

        End Class

        ''' <summary>
        ''' id is an Integer and becomes the paging cursor in GetReturns, which also overwrites
        ''' createdAt on every return it keeps.
        ''' </summary>
        Public Class [Return]
            Public Property id As Integer
            Public Property orderId As String
            Public Property refundType As String
            Public Property refundInitial As Integer
            Public Property refundTotal As Integer
            Public Property creditsTotal As Integer
            Public Property discountsTotal As Integer
            Public Property adjustmentAmount As Integer
            Public Property adjustmentDescription As String
            Public Property paymentTypeName As String
            Public Property loyaltyTotal As Integer
            Public Property voidedAt As Date?
            Public Property voidedReason As String
            Public Property createdAt As Date
            ''' <summary>
            ''' Lineitem and Tax here resolve to the Returns versions declared below, not the Orders
            ''' ones.
            ''' </summary>
            Public Property lineItems As List(Of Lineitem)
            Public Property taxes As List(Of Tax)
            Public Property createdBy As Createdby
            Public Property voidedBy As Createdby

        End Class

        Public Class Createdby
            Public Property id As Integer?
            Public Property email As String
            Public Property firstName As String
            Public Property lastName As String

        End Class

        Public Class Lineitem
            Public Property orderLineItemId As Integer
            Public Property type As String
            Public Property inventoryAction As String
            Public Property quantity As Integer
            Public Property reason As String
            Public Property fulfillAs As List(Of Fulfilla)

        End Class


        ''' <summary>
        ''' optionSum is an Integer here, whereas Orders.Fulfilla declares it Decimal, so the two
        ''' shapes are not interchangeable.
        ''' </summary>
        Public Class Fulfilla
            Public Property optionSum As Integer
            Public Property quantityFulfilled As String
            Public Property productOptionId As Integer?
            Public Property pkg As Pkg

        End Class

        Public Class Pkg
            Public Property label As String
            Public Property unit As String
            Public Property costPerUnit As String

        End Class

        Public Class Tax
            Public Property taxId As Integer?
            Public Property amount As Integer
            Public Property description As String
            Public Property refunded As Boolean
            Public Property rate As String
            Public Property included As Boolean
            Public Property exemptable As Boolean
            Public Property type As String
            Public Property tier As String

        End Class

    End Class

    ''' <summary>
    ''' Shapes of the purchase-orders endpoint. Several totals and amounts are declared String and
    ''' keep the service's text, while others are Integer.
    ''' </summary>
    Public Class PurchaseOrders
        Public Class PurchaseOrdersRoot
            Public Property data As List(Of PurchaseOrder)

        End Class

        ''' <summary>
        ''' createdAt is the date GetPurchaseOrders filters on, and id, converted to a string, is
        ''' its paging cursor.
        ''' </summary>
        Public Class PurchaseOrder
            Public Property id As Integer
            Public Property status As String
            Public Property notes As String
            Public Property expectedAt As String
            Public Property paymentStatus As String
            Public Property paymentTerms As String
            Public Property paymentTermsDueDate As String
            Public Property totalAmount As String
            Public Property totalAmountReceived As String
            Public Property subtotal As Integer
            Public Property finalTotal As Integer
            Public Property caExciseTotal As Integer
            Public Property shippingHandlingFee As Integer
            Public Property shippingHandlingFeeExcise As Integer
            Public Property amountPaid As Integer
            Public Property amountOutstanding As Integer
            Public Property externalInvoiceNumber As String
            Public Property createdAt As Date
            Public Property vendor As Vendor
            Public Property lineItems As List(Of Lineitem)

        End Class

        Public Class Vendor
            Public Property id As Integer?
            Public Property name As String
            Public Property phone As String
            Public Property notes As String
            Public Property email As String
            Public Property sellerPermitNumber As String
            Public Property street1 As String
            Public Property street2 As String
            Public Property city As String
            Public Property state As String
            Public Property postalCode As String
            Public Property createdAt As Date?

        End Class

        ''' <summary>
        ''' Product here resolves to PurchaseOrders.Product, not Products.Product.
        ''' </summary>
        Public Class Lineitem
            Public Property id As Integer
            Public Property amount As String
            Public Property costPerUnit As String
            Public Property subtotal As Integer
            Public Property amountReceived As String
            Public Property finalTotal As Integer
            Public Property caExcisePerUnit As String
            Public Property caExciseTotal As Integer
            Public Property createdAt As Date
            Public Property receptions As List(Of Reception)
            Public Property product As Product

        End Class

        Public Class Reception
            Public Property inventoryLocationId As Integer?
            Public Property amount As String
            Public Property createdAt As Date?

        End Class

        Public Class Product
            Public Property id As Integer?
            Public Property name As String
            Public Property unit As String
            Public Property strainType As String
            Public Property createdAt As Date?
            Public Property primaryCategory As Primarycategory

        End Class

        Public Class Primarycategory
            Public Property id As Integer?
            Public Property name As String
            Public Property cannabisType As String
            Public Property createdAt As Date?

        End Class

    End Class

    ''' <summary>
    ''' Shapes of the products response, which carries catalog meta alongside the product list;
    ''' GetProducts returns only the list.
    ''' </summary>
    Public Class Products
        Public Class ProductsRoot
            Public Property data As List(Of Product)
            Public Property meta As Meta

        End Class

        Public Class Meta
            Public Property categories As List(Of Category)
            Public Property subCategories As Subcategories
            Public Property inventoryLocations As List(Of Inventorylocation)

        End Class

        ''' <summary>
        ''' Each property binds to a JSON key of the same name, ignoring case, so this class fixes
        ''' which subcategory keys are read; unlisted keys are dropped. Donation and Specials are
        ''' List(Of Object), which Newtonsoft fills with JSON token objects.
        ''' </summary>
        Public Class Subcategories
            Public Property Vapes As List(Of String)
            Public Property Edibles As List(Of String)
            Public Property PreRolls As List(Of String)
            Public Property Concentrates As List(Of String)
            Public Property Flowers As List(Of String)
            Public Property Accessory As List(Of String)
            Public Property _001Samples As List(Of String)
            Public Property SeedsClones As List(Of String)
            Public Property Donation As List(Of Object)
            Public Property Specials As List(Of Object)
            Public Property Topicals As List(Of String)

        End Class

        Public Class Category
            Public Property id As Integer?
            Public Property name As String
            Public Property order As Integer
            Public Property cannabisType As String
            Public Property logoPath As String
            Public Property useProductPhotos As Boolean

        End Class

        Public Class Inventorylocation
            Public Property id As Integer?
            Public Property name As String

        End Class

        ''' <summary>
        ''' Primarycategory, Brand and [Option] resolve to the Products versions. Options carry
        ''' per-location stock as Locationinventory, while the product's own locationInventory uses
        ''' Locationinventory1.
        ''' </summary>
        Public Class Product
            Public Property id As Integer?
            Public Property organizationId As Integer
            Public Property name As String
            Public Property unit As String
            Public Property strainType As String
            Public Property strainName As String
            Public Property percentThc As String
            Public Property percentCbd As String
            Public Property thcAmount As String
            Public Property thcAmountEach As String
            Public Property thcAmountRangeLow As String
            Public Property thcAmountRangeHigh As String
            Public Property thcUnit As String
            Public Property cbdAmount As String
            Public Property cbdAmountEach As String
            Public Property cbdAmountRangeLow As String
            Public Property cbdAmountRangeHigh As String
            Public Property cbdUnit As String
            Public Property description As String
            Public Property createdAt As Date
            Public Property isActive As Boolean
            Public Property isFeatured As Boolean
            Public Property archivedAt As Date?
            Public Property salesPriceUnit As String
            Public Property inventoryType As String
            Public Property unitPlural As String
            Public Property movingAverageCostPerUnit As String
            Public Property isCompliant As Boolean
            Public Property options As List(Of [Option])
            Public Property photos As List(Of Photo)
            Public Property primaryCategory As Primarycategory
            Public Property brand As Brand
            Public Property locationInventory As List(Of Locationinventory1)
            Public Property subCategories As List(Of Subcategory)

        End Class

        Public Class Primarycategory
            Public Property id As Integer?
            Public Property name As String
            Public Property order As Integer
            Public Property cannabisType As String
            Public Property logoPath As String
            Public Property useProductPhotos As Boolean

        End Class

        Public Class Brand
            Public Property id As Integer?
            Public Property name As String

        End Class

        ''' <summary>
        ''' The brackets are needed because Option is a Visual Basic keyword.
        ''' </summary>
        Public Class [Option]
            Public Property id As Integer?
            Public Property productId As Integer
            Public Property name As String
            Public Property amount As Single
            Public Property price As Integer
            Public Property salesPrice As Integer?
            Public Property createdAt As Date
            Public Property upc As String
            Public Property content As String
            Public Property movingAverageCostPerUnit As String
            Public Property locationInventory As List(Of Locationinventory)

        End Class
        ''' <summary>
        ''' Stock of one option at one location. maxQuantity is the one field that
        ''' Locationinventory1 lacks.
        ''' </summary>
        Public Class Locationinventory
            Public Property inventoryLocationId As Integer?
            Public Property amount As String
            Public Property maxQuantity As Integer

        End Class
        Public Class Photo
            Public Property id As Integer?
            Public Property productId As Integer
            Public Property path As String
            Public Property createdAt As Date
            Public Property format As String
            Public Property fullPath As String

        End Class

        ''' <summary>
        ''' Product-level stock per location, with amount kept as text.
        ''' </summary>
        Public Class Locationinventory1
            Public Property inventoryLocationId As Integer?
            Public Property amount As String

        End Class

        Public Class Subcategory
            Public Property id As Integer?
            Public Property name As String

        End Class

    End Class
End Class
