' Wraps each call to a remote validation, file-map and dataset web service in a blocking function
' that reports failure as a value. Each function picks its base address from isTestURL (a fixed
' localhost port) or prodDomain, builds the request with WebRequest, and waits up to two minutes
' for a reply. The POST functions serialize a CheckinClass request object with Json.NET into UTF-8
' bytes, and the GET functions put their arguments into the query string. Depending on the
' function, failure comes back as False, an empty list, or a default CheckinClass object,
' sometimes with Message set to the exception text. The module holds no fields, so no call depends
' on another having run first.
Imports System.Data.Odbc
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports System.Text
Imports System.Threading
Imports System.Reflection
Imports Newtonsoft.Json

Imports System.Security.Cryptography
Public Module CheckinModule

    ''' <summary>
    ''' Reports product use to the CheckIn endpoint, naming the database reached through an ODBC DSN
    ''' as the connected source. Returns True only when the service answers 201 Created. Any
    ''' exception gives False, including the WebException that GetResponse raises for a 4xx or 5xx
    ''' status.
    ''' </summary>
    Public Function TreezProductActivity(ByVal treezDSN As String, ByVal prodID As Integer, Optional ByVal isTestURL As Boolean = False, Optional ByVal connectedEntity As String = "", Optional ByVal prodDomain As String = "https://vendor-portal.example") As Boolean
        ' The initial True is a placeholder: the Created branch, the retry-limit branch and the
        ' Catch each assign a value before the function returns.
        Dim checkInSuccessful As Boolean = True
        Dim treezConn As New OdbcConnection
        Dim companyName As String = ""
        Try
            ' treezDSN must name an ODBC data source configured on this machine. The connection is
            ' opened only to read which database it points at, and nothing is queried.
            treezConn = New OdbcConnection("DSN=" & treezDSN)
            treezConn.Open()
            If treezConn.State = ConnectionState.Open Then
                ' This database name is sent below as ConnectedSource, so whatever database the
                ' DSN selects becomes the reported source.
                companyName = treezConn.Database
            End If
        Catch ex As Exception
            ' A failed connection does not stop the check-in. The service receives this fixed text
            ' as the source, so the activity is still reported.
            companyName = "Error Connecting to Treez"
        Finally
            ' Closing in Finally releases the connection whether or not reading the name worked.
            ' If Open threw, State is not Open and Close is skipped.
            If treezConn.State = ConnectionState.Open Then treezConn.Close()
        End Try

        Try
            ' ProductActivity is an outer wrapper whose ActivityItem property carries the fields,
            ' so the posted JSON has one nested object under that name.
            Dim prodActivity As New CheckinClass.ProductActivity
            Dim activityItem As New CheckinClass.ActivityItem
            activityItem.ProductID = prodID
            activityItem.ConnectedSource = companyName
            ' Upper-casing gives the same machine one spelling in every check-in and login sent by
            ' this module.
            activityItem.ComputerName = My.Computer.Name.ToUpper
            ' Date.Now is the local clock of the user's machine, with no conversion to UTC.
            activityItem.UserLocalTime = Date.Now


            activityItem.ConnectedEntity = connectedEntity
            ' My.Application reads the version of the calling program's assembly, so the report
            ' carries the version of whichever application hosts this module.
            activityItem.ConnectedVersion = My.Application.Info.Version.ToString()

            prodActivity.ActivityItem = activityItem

            ' JObject.FromObject walks the wrapper's public properties, so adding or renaming a
            ' property in ProductActivity or ActivityItem changes the JSON the endpoint receives.
            Dim PayloadJson As JObject = JObject.FromObject(prodActivity)

            Dim data As Byte()

            ' ContentLength must match the byte count of this UTF-8 text, not its character count.
            ' Non-ASCII characters in names take more than one byte each.
            data = Encoding.UTF8.GetBytes(PayloadJson.ToString)

            Dim postUrl As String = ""
            ' With isTestURL set, prodDomain is ignored entirely and the post goes to the fixed
            ' local port.
            If isTestURL Then
                postUrl = "http://localhost:52779/api/Validation/CheckIn"
            Else
                ' The route is appended directly to prodDomain, so prodDomain should end without a
                ' slash or the path will contain a double slash.
                postUrl = prodDomain & "/Web_API/api/Validation/CheckIn"
            End If

            ' WebRequest.Create returns an HttpWebRequest for http and https addresses. The
            ' DirectCast to HttpWebResponse below relies on that, and any other scheme in
            ' prodDomain ends in the Catch.
            Dim request As WebRequest = WebRequest.Create(postUrl)
            ' 120000 ms gives two minutes each to GetRequestStream and GetResponse before they
            ' throw a timeout WebException.
            request.Timeout = 120000
            request.Method = "POST"

            ' HttpWebRequest accepts ContentLength only before GetRequestStream is called, so this
            ' assignment must stay above the stream request.
            request.ContentLength = data.Length
            request.ContentType = "application/json"

            Dim stream As Stream = request.GetRequestStream()

            stream.Write(data, 0, data.Length)
            ' Closing the stream finishes the body. GetResponse comes after it so the whole
            ' payload has been written before a reply is awaited.
            stream.Close()

            Dim response As WebResponse
            Dim retryAttempts As Integer = 0
            ' A 2xx reply other than 201 sleeps and reads again. Trace: with retryAttempts 0, 1
            ' and 2 the loop sleeps 1500 ms and increments, and on the fourth read, at 3, it exits
            ' with False. That adds about 4.5 s of waiting to the calls.
            Do
                response = request.GetResponse()
                Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

                Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
                ' The outer test ends the loop on success or on reaching the retry limit. The
                ' inner test decides which of the two happened.
                If responseStatusCode = HttpStatusCode.Created Or retryAttempts >= 3 Then
                    If responseStatusCode = HttpStatusCode.Created Then
                        checkInSuccessful = True
                    Else
                        checkInSuccessful = False
                    End If
                    ' Closing the response releases its connection before the function returns.
                    httpResponse.Close()
                    Exit Do
                Else
                    Threading.Thread.Sleep(1500)
                    retryAttempts = retryAttempts + 1
                End If

            Loop

        Catch ex As Exception
            ' Connection failures, timeouts, serialization errors and HTTP error statuses all
            ' arrive here, and the caller sees only False with no reason.
            checkInSuccessful = False
        End Try

        Return checkInSuccessful
    End Function

    ''' <summary>
    ''' Does the same check-in as TreezProductActivity but makes no ODBC lookup: the caller's
    ''' qboDatabase string is sent directly as ConnectedSource. The same 201 Created test and
    ''' three-retry loop decide the Boolean result.
    ''' </summary>
    Public Function GeneralProductActivity(ByVal qboDatabase As String, ByVal prodID As Integer, Optional ByVal isTestURL As Boolean = False, Optional ByVal connectedEntity As String = "", Optional ByVal prodDomain As String = "https://vendor-portal.example") As Boolean
        Dim checkInSuccessful As Boolean = True
        Try
            Dim prodActivity As New CheckinClass.ProductActivity
            Dim activityItem As New CheckinClass.ActivityItem
            activityItem.ProductID = prodID
            ' qboDatabase is passed through unchanged, so an empty string is reported as an empty
            ' source rather than being replaced with fallback text.
            activityItem.ConnectedSource = qboDatabase
            activityItem.ComputerName = My.Computer.Name.ToUpper
            activityItem.UserLocalTime = Date.Now


            activityItem.ConnectedEntity = connectedEntity
            activityItem.ConnectedVersion = My.Application.Info.Version.ToString()

            prodActivity.ActivityItem = activityItem

            Dim PayloadJson As JObject = JObject.FromObject(prodActivity)

            Dim data As Byte()

            data = Encoding.UTF8.GetBytes(PayloadJson.ToString)

            Dim postUrl As String = ""
            If isTestURL Then
                postUrl = "http://localhost:52779/api/Validation/CheckIn"
            Else
                postUrl = prodDomain & "/Web_API/api/Validation/CheckIn"
            End If

            Dim request As WebRequest = WebRequest.Create(postUrl)
            request.Timeout = 120000
            request.Method = "POST"

            request.ContentLength = data.Length
            request.ContentType = "application/json"

            Dim stream As Stream = request.GetRequestStream()

            stream.Write(data, 0, data.Length)
            stream.Close()

            Dim response As WebResponse
            Dim retryAttempts As Integer = 0
            Do
                ' Each pass calls GetResponse again on the same request object, because the body
                ' was written only once above.
                response = request.GetResponse()
                Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

                Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
                If responseStatusCode = HttpStatusCode.Created Or retryAttempts >= 3 Then
                    If responseStatusCode = HttpStatusCode.Created Then
                        checkInSuccessful = True
                    Else
                        checkInSuccessful = False
                    End If
                    httpResponse.Close()
                    Exit Do
                Else
                    Threading.Thread.Sleep(1500)
                    ' Thread.Sleep blocks the calling thread, so a caller on a UI thread stays
                    ' frozen for the sleeps as well as the two-minute timeouts.
                    retryAttempts = retryAttempts + 1
                End If

            Loop

        Catch ex As Exception
            ' Any failure, including a 4xx or 5xx reply raised as WebException, ends here with
            ' False.
            checkInSuccessful = False
        End Try

        Return checkInSuccessful
    End Function

    ''' <summary>
    ''' Fetches the QBO application connection record for a product. isTestURL picks the host and
    ''' isTestEnv picks the env value independently, so the local service can be asked for Prod
    ''' settings and the production host for Test settings.
    ''' </summary>
    Public Function QBOApplicationConnection(ByVal productID As Integer, Optional ByVal isTestURL As Boolean = False, Optional ByVal isTestEnv As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.QBOConnection
        Dim qboconnectionDetails As New CheckinClass.QBOConnection

        Dim connEnv As String = "Prod"
        ' Example: productID 12 with isTestEnv True produces the query id=12&env=Test. With the
        ' default it is id=12&env=Prod.
        If isTestEnv Then connEnv = "Test"

        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/Validation/GetQBOAppConnection?id=" & productID.ToString() & "&env=" & connEnv
            Else
                getUrl = prodDomain & "/Web_API/api/Validation/GetQBOAppConnection?id=" & productID.ToString() & "&env=" & connEnv
            End If

            ' The GET sends no body, so unlike the POST functions it sets no ContentLength and
            ' opens no request stream.
            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            ' A 2xx status other than 200, such as 204, skips parsing and returns the empty
            ' QBOConnection created at the top.
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                ' Closing the reader also closes the response stream it wraps.
                reader.Close()
                httpResponse.Close()
                ' Parsing into a JObject first means the body must be a JSON object. An array or
                ' bare value throws here and ends in the Catch. The object is then turned back
                ' into text for DeserializeObject.
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                qboconnectionDetails = JsonConvert.DeserializeObject(Of CheckinClass.QBOConnection)(myJObject.ToString)
            End If

        Catch ex As Exception
            ' A failed call and a 200 carrying an empty object both return a QBOConnection with
            ' default fields, so callers must judge success from the fields themselves.
            qboconnectionDetails = New CheckinClass.QBOConnection
        End Try

        Return qboconnectionDetails
    End Function

    ''' <summary>
    ''' Xero counterpart of QBOApplicationConnection. It sends only the product id, with no
    ''' environment parameter. A default XeroConnection comes back on any exception or non-200
    ''' reply.
    ''' </summary>
    Public Function XeroApplicationConnection(ByVal productID As Integer, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.XeroConnection
        Dim xeroConnectionDetails As New CheckinClass.XeroConnection
        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/Validation/GetXeroAppConnection?id=" & productID.ToString()
            Else
                getUrl = prodDomain & "/Web_API/api/Validation/GetXeroAppConnection?id=" & productID.ToString()
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            ' Only 200 OK is deserialized. Other 2xx replies keep the default object created
            ' above.
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                ' The body must be a single JSON object, or Parse throws and the Catch substitutes
                ' a default XeroConnection.
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                xeroConnectionDetails = JsonConvert.DeserializeObject(Of CheckinClass.XeroConnection)(myJObject.ToString)
            End If

        Catch ex As Exception
            xeroConnectionDetails = New CheckinClass.XeroConnection
        End Try

        Return xeroConnectionDetails
    End Function

    ''' <summary>
    ''' Posts a product login and returns the service's login response. There is no retry loop: one
    ''' reply is read, and only a 200 OK body is deserialized.
    ''' </summary>
    Public Function ZALROVIOProductLogin(ByVal userName As String, ByVal password As String, ByVal prodID As Integer, Optional ByVal loginOnly As Boolean = False, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.ZALROVIOLoginResponse
        Dim loginInfoResponse As New CheckinClass.ZALROVIOLoginResponse()
        Try
            Dim prodLogin As New CheckinClass.ZALROVIOLoginRequest()
            Dim login As New CheckinClass.ZALROVIOLogin
            login.UserName = userName
            ' The password argument is stored in EncryptedPassword exactly as passed, since no
            ' encryption happens in this function. The caller must supply it in the form the
            ' endpoint expects.
            login.EncryptedPassword = password
            login.Product_id = prodID
            ' The machine name is upper-cased the same way as in the check-in functions, so logins
            ' and activity reports carry matching machine names.
            login.MachineName = My.Computer.Name.ToUpper()
            login.LoginOnly = loginOnly

            prodLogin.Login = login

            ' The JSON nests the login fields under the Login property of ZALROVIOLoginRequest.
            Dim PayloadJson As JObject = JObject.FromObject(prodLogin)
            Dim data As Byte()
            data = Encoding.UTF8.GetBytes(PayloadJson.ToString)
            Dim postUrl As String = ""
            If isTestURL Then
                postUrl = "http://localhost:52779/api/Validation/ProductLogin"
            Else
                postUrl = prodDomain & "/Web_API/api/Validation/ProductLogin"
            End If
            Dim request As WebRequest = WebRequest.Create(postUrl)
            request.Timeout = 120000
            request.Method = "POST"
            request.ContentLength = data.Length
            request.ContentType = "application/json"
            Dim stream As Stream = request.GetRequestStream()
            stream.Write(data, 0, data.Length)
            stream.Close()
            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)
            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            ' A 2xx status other than 200 leaves loginInfoResponse as the default object from the
            ' top of the method.
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                loginInfoResponse = JsonConvert.DeserializeObject(Of CheckinClass.ZALROVIOLoginResponse)(myJObject.ToString)
            End If
        Catch ex As Exception

        End Try
        ' The Catch above is empty, so an exception returns the same default response as a non-200
        ' reply, with no Message set. The activity functions below, by contrast, record the
        ' exception text.
        Return loginInfoResponse
    End Function

    ''' <summary>
    ''' Sends the same ActivityItem payload as GeneralProductActivity to CheckInWithVersionCheck and
    ''' returns the decoded ZALROVIOActivityResponse instead of a Boolean. Success here is 200 OK,
    ''' not the 201 Created used by the plain check-ins.
    ''' </summary>
    Public Function ZALROVIOProductActivityWithVersionCheck(ByVal qboDatabase As String, ByVal prodID As Integer, Optional ByVal isTestURL As Boolean = False, Optional ByVal connectedEntity As String = "", Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.ZALROVIOActivityResponse
        Dim activityResponse As New CheckinClass.ZALROVIOActivityResponse()
        Try
            Dim prodActivity As New CheckinClass.ProductActivity
            Dim activityItem As New CheckinClass.ActivityItem
            activityItem.ProductID = prodID
            activityItem.ConnectedSource = qboDatabase
            activityItem.ComputerName = My.Computer.Name.ToUpper
            activityItem.UserLocalTime = Date.Now

            activityItem.ConnectedEntity = connectedEntity
            activityItem.ConnectedVersion = My.Application.Info.Version.ToString()

            prodActivity.ActivityItem = activityItem

            ' Serializing the wrapper gives the same nested JSON shape as the plain check-in, so
            ' the version-check route receives an identical body.
            Dim PayloadJson As JObject = JObject.FromObject(prodActivity)

            Dim data As Byte()

            data = Encoding.UTF8.GetBytes(PayloadJson.ToString)

            Dim postUrl As String = ""
            If isTestURL Then
                postUrl = "http://localhost:52779/api/Validation/CheckInWithVersionCheck"
            Else
                postUrl = prodDomain & "/Web_API/api/Validation/CheckInWithVersionCheck"
            End If

            Dim request As WebRequest = WebRequest.Create(postUrl)
            request.Timeout = 120000
            request.Method = "POST"

            request.ContentLength = data.Length
            request.ContentType = "application/json"

            Dim stream As Stream = request.GetRequestStream()

            stream.Write(data, 0, data.Length)
            stream.Close()

            Dim response As WebResponse
            Dim retryAttempts As Integer = 0
            Do
                ' Each pass calls GetResponse again on the one request whose body was already
                ' written above.
                response = request.GetResponse()
                Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

                Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
                ' Trace: a 201 or 204 reply is not OK, so reads at retryAttempts 0, 1 and 2 each
                ' sleep 1500 ms. The fourth read exits through the Else branch with that status
                ' recorded, for example Message "Created" for 201.
                If responseStatusCode = HttpStatusCode.OK Or retryAttempts >= 3 Then
                    If responseStatusCode = HttpStatusCode.OK Then
                        Dim dataStream As Stream = httpResponse.GetResponseStream()
                        Dim reader As New StreamReader(dataStream)
                        Dim jsonResponse As String = reader.ReadToEnd()
                        reader.Close()
                        httpResponse.Close()
                        Dim myJObject As JObject = JObject.Parse(jsonResponse)
                        ' The body fills the response first. Code and Message are then overwritten
                        ' with the HTTP status, so any Message the server put in the body is not
                        ' kept.
                        activityResponse = JsonConvert.DeserializeObject(Of CheckinClass.ZALROVIOActivityResponse)(myJObject.ToString)
                        activityResponse.Code = responseStatusCode
                        ' ToString on the enum gives its name, so a successful call always carries
                        ' Message "OK".
                        activityResponse.Message = responseStatusCode.ToString()
                    Else
                        ' Only a 2xx or 3xx status can reach here, because GetResponse throws for
                        ' 4xx and 5xx before the status is checked.
                        activityResponse.Code = httpResponse.StatusCode
                        activityResponse.Message = httpResponse.StatusCode.ToString()
                    End If
                    Exit Do
                Else
                    Threading.Thread.Sleep(1500)
                    retryAttempts = retryAttempts + 1
                End If

            Loop

        Catch ex As Exception
            ' A fresh object discards anything partly filled. Code stays at its default and
            ' Message holds the exception text, which lets callers tell a transport or parse
            ' failure from an HTTP reply that set Code.
            activityResponse = New CheckinClass.ZALROVIOActivityResponse()
            activityResponse.Message = ex.Message
        End Try

        Return activityResponse
    End Function

    ''' <summary>
    ''' Same payload, retry and result handling as ZALROVIOProductActivityWithVersionCheck, posted
    ''' to VersionCheck instead.
    ''' </summary>
    Public Function ZALROVIOVersionCheck(ByVal qboDatabase As String, ByVal prodID As Integer, Optional ByVal isTestURL As Boolean = False, Optional ByVal connectedEntity As String = "", Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.ZALROVIOActivityResponse
        ' The response starts as a default object. The branches below either replace it from the
        ' body or set only Code and Message on it.
        Dim activityResponse As New CheckinClass.ZALROVIOActivityResponse()
        Try
            Dim prodActivity As New CheckinClass.ProductActivity
            Dim activityItem As New CheckinClass.ActivityItem
            activityItem.ProductID = prodID
            activityItem.ConnectedSource = qboDatabase
            activityItem.ComputerName = My.Computer.Name.ToUpper
            activityItem.UserLocalTime = Date.Now

            activityItem.ConnectedEntity = connectedEntity
            activityItem.ConnectedVersion = My.Application.Info.Version.ToString()

            prodActivity.ActivityItem = activityItem

            Dim PayloadJson As JObject = JObject.FromObject(prodActivity)

            Dim data As Byte()

            data = Encoding.UTF8.GetBytes(PayloadJson.ToString)

            Dim postUrl As String = ""
            If isTestURL Then
                postUrl = "http://localhost:52779/api/Validation/VersionCheck"
            Else
                postUrl = prodDomain & "/Web_API/api/Validation/VersionCheck"
            End If

            Dim request As WebRequest = WebRequest.Create(postUrl)
            request.Timeout = 120000
            request.Method = "POST"

            request.ContentLength = data.Length
            request.ContentType = "application/json"

            Dim stream As Stream = request.GetRequestStream()

            stream.Write(data, 0, data.Length)
            stream.Close()

            Dim response As WebResponse
            Dim retryAttempts As Integer = 0
            Do
                response = request.GetResponse()
                Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

                Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
                ' As in the combined call, only 200 OK counts as success. After three retries the
                ' last status is stored in Code and Message, and no body is read.
                If responseStatusCode = HttpStatusCode.OK Or retryAttempts >= 3 Then
                    If responseStatusCode = HttpStatusCode.OK Then
                        Dim dataStream As Stream = httpResponse.GetResponseStream()
                        Dim reader As New StreamReader(dataStream)
                        Dim jsonResponse As String = reader.ReadToEnd()
                        reader.Close()
                        httpResponse.Close()
                        Dim myJObject As JObject = JObject.Parse(jsonResponse)
                        ' The decoded body is replaced wholesale, and Code and Message are then
                        ' set from the HTTP status.
                        activityResponse = JsonConvert.DeserializeObject(Of CheckinClass.ZALROVIOActivityResponse)(myJObject.ToString)
                        activityResponse.Code = responseStatusCode
                        activityResponse.Message = responseStatusCode.ToString()
                    Else
                        activityResponse.Code = httpResponse.StatusCode
                        activityResponse.Message = httpResponse.StatusCode.ToString()
                    End If
                    Exit Do
                Else
                    Threading.Thread.Sleep(1500)
                    retryAttempts = retryAttempts + 1
                End If

            Loop

        Catch ex As Exception
            ' Message receives the exception text and Code keeps its default, as in the combined
            ' check-in.
            activityResponse = New CheckinClass.ZALROVIOActivityResponse()
            activityResponse.Message = ex.Message
        End Try

        Return activityResponse
    End Function

    ''' <summary>
    ''' Fetches product information by id. ProdID is a string inserted into the query as given. A
    ''' non-200 2xx reply returns the default response with no Message. An exception, including a
    ''' 4xx or 5xx WebException, returns one whose Message is the exception text.
    ''' </summary>
    Public Function GetProductInfo(ProdID As String, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.ProductInfoResponse
        Dim prodInfoResponse As New CheckinClass.ProductInfoResponse
        Try

            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/Validation/GetProductInfo?ProdId=" & ProdID.ToString()
            Else
                getUrl = prodDomain & "/Web_API/api/Validation/GetProductInfo?ProdID=" & ProdID.ToString()
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            ' A single read with no retry loop: the first reply decides the result.
            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                ' The body must be a JSON object for Parse to succeed. Anything else becomes an
                ' exception whose text lands in Message.
                prodInfoResponse = JsonConvert.DeserializeObject(Of CheckinClass.ProductInfoResponse)(myJObject.ToString)

            End If
        Catch ex As Exception
            ' Replacing the object guarantees that only Message is set, with no fields from a
            ' partly read reply.
            prodInfoResponse = New CheckinClass.ProductInfoResponse
            prodInfoResponse.Message = ex.Message
        End Try
        Return prodInfoResponse
    End Function

    ''' <summary>
    ''' Lists the items a customer has registered for a product and license type. The three values
    ''' are joined into the query without encoding, so each must already be valid in a URL. For
    ''' example, custId 5, productId 9 and licenseType L1 give
    ''' custId=5&amp;productId=9&amp;licenseType=L1.
    ''' </summary>
    Public Function GetRegisteredItemList(ByVal CustID As String, ByVal ProdID As String, ByVal licenseType As String, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As List(Of CheckinClass.CustomerProductRegisteredItem)
        Dim prodItemList As New List(Of CheckinClass.CustomerProductRegisteredItem)
        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/Validation/GetRegisteredItemList?custId=" & CustID.ToString() & "&productId=" & ProdID.ToString() & "&licenseType=" & licenseType
            Else
                getUrl = prodDomain & "/Web_API/api/Validation/GetRegisteredItemList?custId=" & CustID.ToString() & "&productId=" & ProdID.ToString() & "&licenseType=" & licenseType
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                ' The text is deserialized directly, without JObject.Parse, because this body is a
                ' JSON array and Parse accepts only an object.
                prodItemList = JsonConvert.DeserializeObject(Of List(Of CheckinClass.CustomerProductRegisteredItem))(jsonResponse)
            End If
        Catch ex As Exception
            ' An empty list on failure means a caller cannot tell an error from a customer who has
            ' no registered items.
            prodItemList = New List(Of CheckinClass.CustomerProductRegisteredItem)
        End Try
        Return prodItemList
    End Function

    ''' <summary>
    ''' Posts one registered item, wrapped in RegisterItemRequest, to RegisterLicenseItem. Returns
    ''' True only on 201 Created. A 200 or other 2xx reply is read three more times, with a 1.5 s
    ''' pause before each, and then reported as False.
    ''' </summary>
    Public Function RegisterItem(ByVal regItem As CheckinClass.CustomerProductRegisteredItem, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As Boolean
        Dim regSuccessful As Boolean = True
        Try
            Dim regItemRequest As New CheckinClass.RegisterItemRequest()
            regItemRequest.RegisterItem = regItem
            ' JObject.FromObject reads regItem's property values at this point, so the request
            ' reflects the item as it is when the call is made.
            Dim PayloadJson As JObject = JObject.FromObject(regItemRequest)
            Dim data As Byte()
            data = Encoding.UTF8.GetBytes(PayloadJson.ToString)

            Dim postUrl As String = ""
            If isTestURL Then
                postUrl = "http://localhost:52779/api/Validation/RegisterLicenseItem"
            Else
                postUrl = prodDomain & "/Web_API/api/Validation/RegisterLicenseItem"
            End If

            Dim request As WebRequest = WebRequest.Create(postUrl)
            request.Timeout = 120000
            request.Method = "POST"

            request.ContentLength = data.Length
            request.ContentType = "application/json"

            Dim stream As Stream = request.GetRequestStream()

            stream.Write(data, 0, data.Length)
            stream.Close()

            Dim response As WebResponse
            Dim retryAttempts As Integer = 0
            Do
                ' Each retry calls GetResponse again on the same request object, without writing
                ' the body again.
                response = request.GetResponse()
                Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

                Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
                ' Success is defined as 201 Created alone, matching the check-in functions rather
                ' than the 200 OK used by the GET calls.
                If responseStatusCode = HttpStatusCode.Created Or retryAttempts >= 3 Then
                    If responseStatusCode = HttpStatusCode.Created Then
                        regSuccessful = True
                    Else
                        regSuccessful = False
                    End If
                    Exit Do
                Else
                    Threading.Thread.Sleep(1500)
                    retryAttempts = retryAttempts + 1
                End If

            Loop

        Catch ex As Exception
            ' Exceptions, including 4xx and 5xx replies raised by GetResponse, give False.
            regSuccessful = False
        End Try

        Return regSuccessful
    End Function

    ''' <summary>
    ''' Mirror of RegisterItem that posts the same wrapper to UnRegisterLicenseItem. Success is
    ''' again 201 Created only, so a removal answered with 200 or 204 is reported as False after the
    ''' retries.
    ''' </summary>
    Public Function UnRegisterItem(ByVal regItem As CheckinClass.CustomerProductRegisteredItem, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As Boolean
        Dim regSuccessful As Boolean = True
        Try
            Dim regItemRequest As New CheckinClass.RegisterItemRequest()
            regItemRequest.RegisterItem = regItem
            ' The wrapper property is still named RegisterItem for a removal, so the JSON shape is
            ' identical to the registration request and only the route differs.
            Dim PayloadJson As JObject = JObject.FromObject(regItemRequest)
            Dim data As Byte()
            data = Encoding.UTF8.GetBytes(PayloadJson.ToString)

            Dim postUrl As String = ""
            If isTestURL Then
                postUrl = "http://localhost:52779/api/Validation/UnRegisterLicenseItem"
            Else
                postUrl = prodDomain & "/Web_API/api/Validation/UnRegisterLicenseItem"
            End If

            Dim request As WebRequest = WebRequest.Create(postUrl)
            request.Timeout = 120000
            request.Method = "POST"

            request.ContentLength = data.Length
            request.ContentType = "application/json"

            Dim stream As Stream = request.GetRequestStream()

            stream.Write(data, 0, data.Length)
            stream.Close()

            Dim response As WebResponse
            Dim retryAttempts As Integer = 0
            Do
                response = request.GetResponse()
                Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

                Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
                If responseStatusCode = HttpStatusCode.Created Or retryAttempts >= 3 Then
                    If responseStatusCode = HttpStatusCode.Created Then
                        regSuccessful = True
                    Else
                        regSuccessful = False
                    End If
                    Exit Do
                Else
                    Threading.Thread.Sleep(1500)
                    retryAttempts = retryAttempts + 1
                End If

            Loop

        Catch ex As Exception
            ' Any exception returns False, just as a non-Created reply does after the retries.
            regSuccessful = False
        End Try

        Return regSuccessful
    End Function


    ''' <summary>
    ''' Fetches a customer's queries for a query id as a JSON array, deserialized straight into a
    ''' list. A non-200 reply or any exception returns an empty list.
    ''' </summary>
    Public Function GetCustomerQueryList(ByVal CustID As String, ByVal QueryID As String, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As List(Of CheckinClass.CustomerQuery)
        Dim custQueryList As New List(Of CheckinClass.CustomerQuery)
        Try
            Dim getUrl = ""
            If isTestURL Then
                ' Both ids are strings joined into the query without encoding, so they must
                ' already be valid in a URL.
                getUrl = "http://localhost:52779/api/Validation/GetCustomerQueryList?custId=" & CustID.ToString() & "&queryId=" & QueryID.ToString()
            Else
                getUrl = prodDomain & "/Web_API/api/Validation/GetCustomerQueryList?custId=" & CustID.ToString() & "&queryId=" & QueryID.ToString()
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                ' Direct deserialization is needed because the body is an array, which
                ' JObject.Parse would reject.
                custQueryList = JsonConvert.DeserializeObject(Of List(Of CheckinClass.CustomerQuery))(jsonResponse)
            End If
        Catch ex As Exception
            custQueryList = New List(Of CheckinClass.CustomerQuery)
        End Try
        Return custQueryList
    End Function

    ''' <summary>
    ''' Lists the entities assigned to a customer for a product. A non-200 reply or any exception
    ''' returns an empty list, so an error looks the same as having no assignments.
    ''' </summary>
    Public Function GetAssignedEntityList(ByVal CustID As String, ByVal ProductID As String, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As List(Of CheckinClass.AssignedEntity)
        Dim assignedEntityList As New List(Of CheckinClass.AssignedEntity)
        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/Validation/GetAssignedEntityList?custId=" & CustID.ToString() & "&productId=" & ProductID.ToString()
            Else
                getUrl = prodDomain & "/Web_API/api/Validation/GetAssignedEntityList?custId=" & CustID.ToString() & "&productId=" & ProductID.ToString()
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                ' The body is a JSON array, so it is deserialized directly rather than through
                ' JObject.Parse.
                assignedEntityList = JsonConvert.DeserializeObject(Of List(Of CheckinClass.AssignedEntity))(jsonResponse)
            End If
        Catch ex As Exception
            assignedEntityList = New List(Of CheckinClass.AssignedEntity)
        End Try
        Return assignedEntityList
    End Function
    ''' <summary>
    ''' Fetches active info for a user from the Jalvarel route. A non-200 status gives a default
    ''' response, and an exception gives one whose Message is the exception text.
    ''' </summary>
    Public Function GetJalvarelActiveInfo(ByVal UserID As String, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.JalvarelGetActiveInfoResponse
        Dim prodInfoResponse As New CheckinClass.JalvarelGetActiveInfoResponse
        Try

            Dim getUrl = ""
            If isTestURL Then
                ' The query key here is UserId, and the route sits under Jalvarel rather than
                ' Validation, so only the route and key differ from the Validation calls.
                getUrl = "http://localhost:52779/api/Jalvarel/GetActiveInfo?UserId=" & UserID.ToString()
            Else
                getUrl = prodDomain & "/Web_API/api/Jalvarel/GetActiveInfo?UserId=" & UserID.ToString()
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                ' Parse requires a JSON object body. Any other shape throws, and its exception
                ' text ends up in Message.
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                prodInfoResponse = JsonConvert.DeserializeObject(Of CheckinClass.JalvarelGetActiveInfoResponse)(myJObject.ToString)

            End If
        Catch ex As Exception
            prodInfoResponse = New CheckinClass.JalvarelGetActiveInfoResponse
            prodInfoResponse.Message = ex.Message
        End Try
        Return prodInfoResponse
    End Function
    ''' <summary>
    ''' Same as QBOApplicationConnection, including the separate isTestURL and isTestEnv choices,
    ''' but served from the Jalvarel route. Failure yields a default QBOConnection.
    ''' </summary>
    Public Function JalvarelQBOApplicationConnection(ByVal productID As Integer, Optional ByVal isTestURL As Boolean = False, Optional ByVal isTestEnv As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.QBOConnection
        Dim qboconnectionDetails As New CheckinClass.QBOConnection

        Dim connEnv As String = "Prod"
        ' connEnv is computed before the Try, so the env value is fixed even if building the
        ' request later fails.
        If isTestEnv Then connEnv = "Test"

        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/Jalvarel/GetQBOAppConnection?id=" & productID.ToString() & "&env=" & connEnv
            Else
                getUrl = prodDomain & "/Web_API/api/Jalvarel/GetQBOAppConnection?id=" & productID.ToString() & "&env=" & connEnv
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                ' The Jalvarel route returns the same QBOConnection shape, so the Validation and
                ' Jalvarel versions decode through one type.
                qboconnectionDetails = JsonConvert.DeserializeObject(Of CheckinClass.QBOConnection)(myJObject.ToString)
            End If

        Catch ex As Exception
            qboconnectionDetails = New CheckinClass.QBOConnection
        End Try

        Return qboconnectionDetails
    End Function
    ''' <summary>
    ''' Jalvarel counterpart of GetProductInfo, with the same split between non-200 (default
    ''' response) and exception (Message set).
    ''' </summary>
    Public Function GetJalvarelProductInfo(ProdID As String, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.JalvarelGetProductInfoResponse
        Dim prodInfoResponse As New CheckinClass.JalvarelGetProductInfoResponse
        Try

            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/Jalvarel/GetProductInfo?ProdId=" & ProdID.ToString()
            Else
                getUrl = prodDomain & "/Web_API/api/Jalvarel/GetProductInfo?ProdID=" & ProdID.ToString()
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                ' Only 200 OK fills the response. Other 2xx replies keep the default object, with
                ' Message left unset.
                prodInfoResponse = JsonConvert.DeserializeObject(Of CheckinClass.JalvarelGetProductInfoResponse)(myJObject.ToString)

            End If
        Catch ex As Exception
            prodInfoResponse = New CheckinClass.JalvarelGetProductInfoResponse
            prodInfoResponse.Message = ex.Message
        End Try
        Return prodInfoResponse
    End Function
    ''' <summary>
    ''' Fetches extractor info for a user from the Jalvarel route. A non-200 status returns a
    ''' default response, and an exception sets Message.
    ''' </summary>
    Public Function GetJalvarelExtractorInfo(ByVal UserID As String, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.JalvarelGetExtractorInfoResponse
        Dim prodInfoResponse As New CheckinClass.JalvarelGetExtractorInfoResponse
        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/Jalvarel/GetExtractorInfo?UserId=" & UserID.ToString()
            Else
                getUrl = prodDomain & "/Web_API/api/Jalvarel/GetExtractorInfo?UserId=" & UserID.ToString()
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                ' The body must be a single JSON object. An array or bare value throws and becomes
                ' the Message.
                prodInfoResponse = JsonConvert.DeserializeObject(Of CheckinClass.JalvarelGetExtractorInfoResponse)(myJObject.ToString)

            End If
        Catch ex As Exception
            prodInfoResponse = New CheckinClass.JalvarelGetExtractorInfoResponse
            prodInfoResponse.Message = ex.Message
        End Try
        Return prodInfoResponse
    End Function
    ''' <summary>
    ''' Posts a Jalvarel check-in. ACSIprodID fills ZALROVIO_Product_ID and JalvarelProdID fills
    ''' Jalvarel_Product_ID, so swapping the arguments reports under the wrong products. Omitted
    ''' optional strings are sent as empty values. Returns True only on 201 Created.
    ''' </summary>
    Public Function JalvarelProductActivityCheckIn(ByVal qboDatabase As String, ByVal ACSIprodID As Integer, ByVal JalvarelProdID As Integer, Optional ByVal isTestURL As Boolean = False, Optional ByVal User_id As String = "", Optional ByVal Extractor_id As String = "", Optional ByVal Accounting_Software As String = "", Optional ByVal Status As String = "", Optional ByVal prodDomain As String = "https://vendor-portal.example") As Boolean
        Dim checkInSuccessful As Boolean = True
        Try
            ' The Jalvarel payload types are used rather than ProductActivity, so the JSON nests
            ' the fields under JalvarelActivityItem, a different outer name from the Validation
            ' check-ins.
            Dim prodActivity As New CheckinClass.JalvarelProductActivity
            Dim activityItem As New CheckinClass.JalvarelActivityItem
            activityItem.Jalvarel_Product_ID = JalvarelProdID
            activityItem.ZALROVIO_Product_ID = ACSIprodID
            activityItem.User_id = User_id
            activityItem.Extractor_id = Extractor_id
            activityItem.ComputerName = My.Computer.Name.ToUpper
            ' Local machine time, as in the other check-ins, with no conversion to UTC.
            activityItem.UserLocalTime = Date.Now
            activityItem.ConnectedVersion = My.Application.Info.Version.ToString()
            activityItem.Accounting_Software = Accounting_Software
            activityItem.Status = Status

            prodActivity.JalvarelActivityItem = activityItem

            ' The serialized object carries both product ids side by side, along with the optional
            ' user, extractor, accounting software and status strings.
            Dim PayloadJson As JObject = JObject.FromObject(prodActivity)

            Dim data As Byte()

            data = Encoding.UTF8.GetBytes(PayloadJson.ToString)

            Dim postUrl As String = ""
            If isTestURL Then
                postUrl = "http://localhost:52779/api/Jalvarel/CheckIn"
            Else
                postUrl = prodDomain & "/Web_API/api/Jalvarel/CheckIn"
            End If

            Dim request As WebRequest = WebRequest.Create(postUrl)
            request.Timeout = 120000
            request.Method = "POST"

            request.ContentLength = data.Length
            request.ContentType = "application/json"

            Dim stream As Stream = request.GetRequestStream()

            stream.Write(data, 0, data.Length)
            stream.Close()

            Dim response As WebResponse
            Dim retryAttempts As Integer = 0
            Do
                response = request.GetResponse()
                Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

                Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
                ' The same retry rule as the other check-ins applies: three 1.5 s retries on a
                ' non-201 2xx reply, then False.
                If responseStatusCode = HttpStatusCode.Created Or retryAttempts >= 3 Then
                    If responseStatusCode = HttpStatusCode.Created Then
                        checkInSuccessful = True
                    Else
                        checkInSuccessful = False
                    End If
                    ' The response is closed on both the success and the retry-limit exits before
                    ' leaving the loop.
                    httpResponse.Close()
                    Exit Do
                Else
                    Threading.Thread.Sleep(1500)
                    retryAttempts = retryAttempts + 1
                End If

            Loop

        Catch ex As Exception
            ' Any exception, including a 4xx or 5xx reply, makes the check-in report False.
            checkInSuccessful = False
        End Try

        Return checkInSuccessful
    End Function

    ''' <summary>
    ''' Looks up one Excel location by app id, workbook, worksheet and column name through the
    ''' FileMap route. All four values are appended to the query without encoding, so names that
    ''' contain spaces, an ampersand or a hash must be encoded by the caller to keep the query
    ''' intact.
    ''' </summary>
    Public Function ExcelLocByName(AppID As String, ByVal WorkBook As String, ByVal Worksheet As String, ByVal Column As String, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.FileMapResponse
        Dim prodInfoResponse As New CheckinClass.FileMapResponse
        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/FileMap/GetExcelLocByName/AppID?appID=" & AppID & "&workbook=" & WorkBook & "&worksheet=" & Worksheet & "&column=" & Column
            Else
                getUrl = prodDomain & "/Web_API/api/FileMap/GetExcelLocByName/AppID?appID=" & AppID & "&workbook=" & WorkBook & "&worksheet=" & Worksheet & "&column=" & Column
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                ' Only a 200 body that is a JSON object fills the FileMapResponse. An exception
                ' returns a fresh one with Message set.
                prodInfoResponse = JsonConvert.DeserializeObject(Of CheckinClass.FileMapResponse)(myJObject.ToString)

            End If
        Catch ex As Exception
            prodInfoResponse = New CheckinClass.FileMapResponse
            prodInfoResponse.Message = ex.Message
        End Try
        Return prodInfoResponse
    End Function
    ''' <summary>
    ''' Lists Excel locations for an app, optionally narrowed by workbook, worksheet and column.
    ''' Omitted filters are still sent as empty parameters: AppID 3 alone gives
    ''' appID=3&amp;workbook=&amp;worksheet=&amp;column=, and the service decides what an empty
    ''' value means.
    ''' </summary>
    Public Function ExcelLocList(ByVal AppID As String, Optional ByVal WorkBook As String = "", Optional ByVal Worksheet As String = "", Optional ByVal Column As String = "", Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.FileMapResponse
        Dim prodInfoResponse As New CheckinClass.FileMapResponse
        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/FileMap/GetExcelLocList/AppID?appID=" & AppID & "&workbook=" & WorkBook & "&worksheet=" & Worksheet & "&column=" & Column
            Else
                getUrl = prodDomain & "/Web_API/api/FileMap/GetExcelLocList/AppID?appID=" & AppID & "&workbook=" & WorkBook & "&worksheet=" & Worksheet & "&column=" & Column
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                ' The list arrives wrapped in a single FileMapResponse object, so the body must be
                ' a JSON object for Parse to accept it.
                prodInfoResponse = JsonConvert.DeserializeObject(Of CheckinClass.FileMapResponse)(myJObject.ToString)

            End If
        Catch ex As Exception
            ' On an exception the caller gets an empty FileMapResponse whose Message is the
            ' exception text.
            prodInfoResponse = New CheckinClass.FileMapResponse
            prodInfoResponse.Message = ex.Message
        End Try
        Return prodInfoResponse
    End Function

    ''' <summary>
    ''' Fetches one Treez dataset definition by name. The name is appended to the query without
    ''' encoding. A non-200 reply returns the default response, and an exception sets Message.
    ''' </summary>
    Public Function TreezDatasetByName(ByVal DatasetName As String, Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.TreezDatasetResponse
        Dim prodInfoResponse As New CheckinClass.TreezDatasetResponse
        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/TreezDataset/GetTreezDatasetByName?datasetName=" & DatasetName
            Else
                getUrl = prodDomain & "/Web_API/api/TreezDataset/GetTreezDatasetByName?datasetName=" & DatasetName
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                ' The body must be a JSON object. Any other shape throws, and its text lands in
                ' Message.
                prodInfoResponse = JsonConvert.DeserializeObject(Of CheckinClass.TreezDatasetResponse)(myJObject.ToString)

            End If
        Catch ex As Exception
            prodInfoResponse = New CheckinClass.TreezDatasetResponse
            prodInfoResponse.Message = ex.Message
        End Try
        Return prodInfoResponse
    End Function
    ''' <summary>
    ''' Fetches every Treez dataset with no filter. The result is one TreezDatasetResponse, so the
    ''' body must be a JSON object rather than a bare array for JObject.Parse to accept it.
    ''' </summary>
    Public Function TreezDatasetList(Optional ByVal isTestURL As Boolean = False, Optional ByVal prodDomain As String = "https://vendor-portal.example") As CheckinClass.TreezDatasetResponse
        Dim prodInfoResponse As New CheckinClass.TreezDatasetResponse
        Try
            Dim getUrl = ""
            If isTestURL Then
                getUrl = "http://localhost:52779/api/TreezDataset/GetTreezDatasetList"
            Else
                getUrl = prodDomain & "/Web_API/api/TreezDataset/GetTreezDatasetList"
            End If

            Dim request As WebRequest = WebRequest.Create(getUrl)
            request.Timeout = 120000
            request.Method = "GET"
            request.ContentType = "application/json"

            Dim response As WebResponse = request.GetResponse()
            Dim httpResponse As HttpWebResponse = DirectCast(response, HttpWebResponse)

            Dim responseStatusCode As HttpStatusCode = httpResponse.StatusCode
            If responseStatusCode = HttpStatusCode.OK Then
                Dim dataStream As Stream = httpResponse.GetResponseStream()
                Dim reader As New StreamReader(dataStream)
                Dim jsonResponse As String = reader.ReadToEnd()
                reader.Close()
                httpResponse.Close()
                Dim myJObject As JObject = JObject.Parse(jsonResponse)
                ' The same response type as TreezDatasetByName is reused, so a caller reads a
                ' single dataset and the full list from the same fields.
                prodInfoResponse = JsonConvert.DeserializeObject(Of CheckinClass.TreezDatasetResponse)(myJObject.ToString)

            End If
        Catch ex As Exception
            prodInfoResponse = New CheckinClass.TreezDatasetResponse
            ' On an exception the caller gets an empty TreezDatasetResponse whose Message is the
            ' exception text.
            prodInfoResponse.Message = ex.Message
        End Try
        Return prodInfoResponse
    End Function
End Module
