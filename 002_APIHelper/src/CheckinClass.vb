''' <summary>
''' Holds only plain data classes nested in CheckinClass, with no logic beyond get and set over
''' backing fields or auto-properties. Request shapes wrap their payload in one outer property:
''' ZALROVIOLoginRequest, RegisterItemRequest, ProductActivity and JalvarelProductActivity each hold
''' a single inner object. Response shapes carry a Code and Message pair that starts at -1 and "".
''' Inheritance links only a few of them: FileMapResponse and TreezDatasetResponse inherit from
''' InfoResponse, and ZALROVIOActivityResponse inherits from ZALROVIOLoginResponse.
''' ProductInfoResponse and the three Jalvarel responses repeat Code and Message with no shared
''' base. The backing-field defaults decide what an unassigned member reads, so they matter as much
''' as the member types.
''' </summary>
Public Class CheckinClass

    ''' <summary>
    ''' Base for FileMapResponse and TreezDatasetResponse, which inherit Code and Message from it.
    ''' The other response classes declare their own copies of these two members instead, so code
    ''' written against InfoResponse accepts only those two subclasses.
    ''' </summary>
    Class InfoResponse
        ''' <summary>
        ''' Starts at -1 rather than the Integer default of 0, so a Code that was never assigned
        ''' reads -1 rather than 0.
        ''' </summary>
        Private _code As Integer = -1
        Public Property Code As Integer
            Get
                Return _code
            End Get
            Set(ByVal value As Integer)
                _code = value
            End Set
        End Property
        ''' <summary>
        ''' Empty string rather than Nothing, so reading Message before any assignment gives ""
        ''' unless a caller explicitly assigns Nothing.
        ''' </summary>
        Private _message As String = ""
        Public Property Message As String
            Get
                Return _message
            End Get
            Set(value As String)
                _message = value
            End Set
        End Property
    End Class
    'Used to track products being run.  Storing when they run, running computer, etc.
    Class ProductActivity
        ''' <summary>
        ''' Auto-property with no initializer, so a new ProductActivity holds Nothing here until an
        ''' ActivityItem is assigned. The wrapper adds one outer ActivityItem level around the
        ''' fields.
        ''' </summary>
        Property ActivityItem As ActivityItem
    End Class
    ''' <summary>
    ''' Auto-properties only, with no initializers: ProductID reads 0 and the strings read Nothing
    ''' until set.
    ''' </summary>
    Class ActivityItem
        Property ProductID As Integer
        Property ConnectedSource As String
        Property ComputerName As String
        ''' <summary>
        ''' UserLocalTime is a non-nullable DateTime structure, so "not recorded" cannot be
        ''' expressed as Nothing. An unset value reads DateTime.MinValue instead.
        ''' </summary>
        Property UserLocalTime As DateTime
        Property ConnectedEntity As String
        Property ConnectedVersion As String


    End Class
    ''' <summary>
    ''' Connection settings keyed by ProductID. No backing field has an initializer, so strings read
    ''' Nothing and ProductID reads 0 until assigned. QBOConnection and XeroConnection share no base
    ''' class, so code handling both must address each type separately.
    ''' </summary>
    Class QBOConnection
        Private _productID As Integer
        Public Property ProductID As Integer
            Get
                Return _productID
            End Get
            Set(ByVal value As Integer)
                _productID = value
            End Set
        End Property
        Private _clientID As String
        Public Property ClientID As String
            Get
                Return _clientID
            End Get
            Set(ByVal value As String)
                _clientID = value
            End Set
        End Property
        ''' <summary>
        ''' Only QBOConnection carries ClientSecret. XeroConnection has no counterpart and holds
        ''' CodeVerifier, Scopes and State in its place.
        ''' </summary>
        Private _clientSecret As String
        Public Property ClientSecret As String
            Get
                Return _clientSecret
            End Get
            Set(ByVal value As String)
                _clientSecret = value
            End Set
        End Property
        Private _redirectURL As String
        Public Property RedirectURL As String
            Get
                Return _redirectURL
            End Get
            Set(ByVal value As String)
                _redirectURL = value
            End Set
        End Property
        Private _queryBaseURL As String
        Public Property QueryBaseURL As String
            Get
                Return _queryBaseURL
            End Get
            Set(value As String)
                _queryBaseURL = value
            End Set
        End Property
        Private _termsOfServiceURL As String
        Public Property TermsOfServiceURL As String
            Get
                Return _termsOfServiceURL
            End Get
            Set(ByVal value As String)
                _termsOfServiceURL = value
            End Set
        End Property
        Private _dataPrivacyURL As String
        Public Property DataPrivacyURL As String
            Get
                Return _dataPrivacyURL
            End Get
            Set(ByVal value As String)
                _dataPrivacyURL = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Has the same ProductID, ClientID, RedirectURL, QueryBaseURL, TermsOfServiceURL and
    ''' DataPrivacyURL members as QBOConnection, with ClientSecret replaced by CodeVerifier, Scopes
    ''' and State. Every string here defaults to Nothing.
    ''' </summary>
    Class XeroConnection
        Private _productID As Integer
        Public Property ProductID As Integer
            Get
                Return _productID
            End Get
            Set(ByVal value As Integer)
                _productID = value
            End Set
        End Property
        Private _clientID As String
        Public Property ClientID As String
            Get
                Return _clientID
            End Get
            Set(ByVal value As String)
                _clientID = value
            End Set
        End Property
        Private _codeVerifier As String
        Public Property CodeVerifier As String
            Get
                Return _codeVerifier
            End Get
            Set(ByVal value As String)
                _codeVerifier = value
            End Set
        End Property
        ''' <summary>
        ''' Scopes is one String, not a list, so several scopes must be combined into a single value
        ''' by whoever sets it.
        ''' </summary>
        Private _scopes As String
        Public Property Scopes As String
            Get
                Return _scopes
            End Get
            Set(value As String)
                _scopes = value
            End Set
        End Property
        ''' <summary>
        ''' State has no initializer, so a new XeroConnection holds Nothing here until a caller
        ''' assigns it.
        ''' </summary>
        Private _state As String
        Public Property State As String
            Get
                Return _state
            End Get
            Set(value As String)
                _state = value
            End Set
        End Property
        Private _redirectURL As String
        Public Property RedirectURL As String
            Get
                Return _redirectURL
            End Get
            Set(ByVal value As String)
                _redirectURL = value
            End Set
        End Property
        Private _queryBaseURL As String
        Public Property QueryBaseURL As String
            Get
                Return _queryBaseURL
            End Get
            Set(value As String)
                _queryBaseURL = value
            End Set
        End Property
        Private _termsOfServiceURL As String
        Public Property TermsOfServiceURL As String
            Get
                Return _termsOfServiceURL
            End Get
            Set(ByVal value As String)
                _termsOfServiceURL = value
            End Set
        End Property
        Private _dataPrivacyURL As String
        Public Property DataPrivacyURL As String
            Get
                Return _dataPrivacyURL
            End Get
            Set(ByVal value As String)
                _dataPrivacyURL = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Adds an outer Login key around the credentials. A bare ZALROVIOLogin is not the request
    ''' shape.
    ''' </summary>
    Public Class ZALROVIOLoginRequest
        Property Login As ZALROVIOLogin
    End Class
    ''' <summary>
    ''' Login payload wrapped by ZALROVIOLoginRequest. Every backing field has a default: "" for
    ''' strings, 0 for Product_id and False for LoginOnly. A partly filled instance therefore has no
    ''' Nothing members unless a caller assigns Nothing.
    ''' </summary>
    Public Class ZALROVIOLogin
        Private _userName As String = ""
        Public Property UserName As String
            Get
                Return _userName
            End Get
            Set(ByVal value As String)
                _userName = value
            End Set
        End Property
        ''' <summary>
        ''' Stores whatever string the caller supplies. This class transforms nothing, so the value
        ''' must already be in its final form when assigned.
        ''' </summary>
        Private _encryptedPassword As String = ""
        Public Property EncryptedPassword As String
            Get
                Return _encryptedPassword
            End Get
            Set(ByVal value As String)
                _encryptedPassword = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 0. The underscore spelling differs from ProductID on ActivityItem and the
        ''' connection classes, so a rename on one side does not carry over to the other.
        ''' </summary>
        Private _product_id As Integer = 0
        Public Property Product_id As Integer
            Get
                Return _product_id
            End Get
            Set(ByVal value As Integer)
                _product_id = value
            End Set
        End Property
        Private _machineName As String = ""
        Public Property MachineName As String
            Get
                Return _machineName
            End Get
            Set(ByVal value As String)
                _machineName = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to False, so a login built without setting LoginOnly carries False.
        ''' </summary>
        Private _loginOnly As Boolean = False
        Public Property LoginOnly As Boolean
            Get
                Return _loginOnly
            End Get
            Set(ByVal value As Boolean)
                _loginOnly = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Result of a login. Code and Message use the same -1 and "" defaults as InfoResponse, but
    ''' this class does not inherit from it. ZALROVIOActivityResponse extends this class instead.
    ''' </summary>
    Public Class ZALROVIOLoginResponse
        Private _code As Integer = -1
        Public Property Code As Integer
            Get
                Return _code
            End Get
            Set(ByVal value As Integer)
                _code = value
            End Set
        End Property
        Private _message As String = ""
        Public Property Message As String
            Get
                Return _message
            End Get
            Set(value As String)
                _message = value
            End Set
        End Property
        ''' <summary>
        ''' CustomerId, KillDate and CountRemaining default to Nothing, so HasValue tells whether a
        ''' value was supplied. Reading .Value on a fresh instance without checking throws
        ''' InvalidOperationException.
        ''' </summary>
        Private _customerId As Integer? = Nothing
        Public Property CustomerId As Integer?
            Get
                Return _customerId
            End Get
            Set(ByVal value As Integer?)
                _customerId = value
            End Set
        End Property
        ''' <summary>
        ''' A plain Boolean, so "not supplied" and False cannot be told apart here.
        ''' </summary>
        Private _isDemo As Boolean = False
        Public Property IsDemo As Boolean
            Get
                Return _isDemo
            End Get
            Set(ByVal value As Boolean)
                _isDemo = value
            End Set
        End Property
        ''' <summary>
        ''' In VB, comparing a KillDate of Nothing with a date yields Nothing, which an If treats as
        ''' False. With KillDate unset, both an "is before" test and an "is after" test fail.
        ''' </summary>
        Private _killDate As DateTime? = Nothing
        Public Property KillDate As DateTime?
            Get
                Return _killDate
            End Get
            Set(ByVal value As DateTime?)
                _killDate = value
            End Set
        End Property
        ''' <summary>
        ''' Same Nothing default as CustomerId. An unset CountRemaining is distinct from a count of
        ''' 0 only through HasValue.
        ''' </summary>
        Private _countRemaining As Integer? = Nothing
        Public Property CountRemaining As Integer?
            Get
                Return _countRemaining
            End Get
            Set(ByVal value As Integer?)
                _countRemaining = value
            End Set
        End Property
        Private _releaseNotesURL As String = ""
        Public Property ReleaseNotesURL As String
            Get
                Return _releaseNotesURL
            End Get
            Set(ByVal value As String)
                _releaseNotesURL = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike CustomerId, KillDate and CountRemaining, MaxLicense starts at 0 rather than
        ''' Nothing. On a new instance MaxLicense.HasValue is True with Value 0, while
        ''' CustomerId.HasValue is False. HasValue here does not show whether a limit was supplied;
        ''' it turns False only if Nothing is assigned.
        ''' </summary>
        Private _maxLicense As Integer? = 0
        Public Property MaxLicense As Integer?
            Get
                Return _maxLicense
            End Get
            Set(ByVal value As Integer?)
                _maxLicense = value
            End Set
        End Property

        ''' <summary>
        ''' Has the same 0 default as MaxLicense, with the same effect on HasValue.
        ''' </summary>
        Private _maxDatabaseLicense As Integer? = 0
        Public Property MaxDatabaseLicense As Integer?
            Get
                Return _maxDatabaseLicense
            End Get
            Set(ByVal value As Integer?)
                _maxDatabaseLicense = value
            End Set
        End Property


    End Class
    ''' <summary>
    ''' Extends the login response with version and check-in fields. An instance can be passed
    ''' wherever a ZALROVIOLoginResponse is expected and still carries Code, Message, CustomerId and
    ''' both MaxLicense values.
    ''' </summary>
    Public Class ZALROVIOActivityResponse
        Inherits ZALROVIOLoginResponse
        Private _currentVersion As String = ""
        Public Property CurrentVersion As String
            Get
                Return _currentVersion
            End Get
            Set(value As String)
                _currentVersion = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to False, so CriticalUpdate reads False unless the value is set.
        ''' </summary>
        Private _criticalUpdate As Boolean = False
        Public Property CriticalUpdate As Boolean
            Get
                Return _criticalUpdate
            End Get
            Set(value As Boolean)
                _criticalUpdate = value
            End Set
        End Property
        Private _installURL As String = ""
        Public Property InstallURL As String
            Get
                Return _installURL
            End Get
            Set(value As String)
                _installURL = value
            End Set
        End Property
        ''' <summary>
        ''' Nullable with a Nothing default, so a fresh instance reports no last connection rather
        ''' than DateTime.MinValue.
        ''' </summary>
        Private _lastConnectionDate As DateTime? = Nothing
        Public Property LastConnectionDate As DateTime?
            Get
                Return _lastConnectionDate
            End Get
            Set(value As DateTime?)
                _lastConnectionDate = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to False, so a response whose CheckedIn was never assigned reads as not checked
        ''' in.
        ''' </summary>
        Private _checkedIn As Boolean = False
        Public Property CheckedIn As Boolean
            Get
                Return _checkedIn
            End Get
            Set(ByVal value As Boolean)
                _checkedIn = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Repeats Code and Message with InfoResponse's defaults, without inheriting. Shares
    ''' CurrentVersion, CriticalUpdate, InstallURL and ReleaseNotesURL with
    ''' ZALROVIOActivityResponse, and adds Encryption_Key_URL, UpdaterURL and UpdateMessage. None of
    ''' these types is related by inheritance, so values are copied member by member.
    ''' </summary>
    Class ProductInfoResponse
        Private _code As Integer = -1
        Public Property Code As Integer
            Get
                Return _code
            End Get
            Set(ByVal value As Integer)
                _code = value
            End Set
        End Property
        Private _message As String = ""
        Public Property Message As String
            Get
                Return _message
            End Get
            Set(value As String)
                _message = value
            End Set
        End Property
        ''' <summary>
        ''' CurrentVersion is kept as text. An ordinal string comparison puts "10.0" before "9.0",
        ''' because '1' sorts before '9', so ordering versions numerically needs a parse such as
        ''' Version.Parse first.
        ''' </summary>
        Private _currentVersion As String = ""
        Public Property CurrentVersion As String
            Get
                Return _currentVersion
            End Get
            Set(value As String)
                _currentVersion = value
            End Set
        End Property
        Private _criticalUpdate As Boolean = False
        Public Property CriticalUpdate As Boolean
            Get
                Return _criticalUpdate
            End Get
            Set(value As Boolean)
                _criticalUpdate = value
            End Set
        End Property
        Private _installURL As String = ""
        Public Property InstallURL As String
            Get
                Return _installURL
            End Get
            Set(value As String)
                _installURL = value
            End Set
        End Property
        Private _encryption_Key_URL As String = ""
        Public Property Encryption_Key_URL As String
            Get
                Return _encryption_Key_URL
            End Get
            Set(ByVal value As String)
                _encryption_Key_URL = value
            End Set
        End Property
        Private _updaterURL As String = ""
        Public Property UpdaterURL As String
            Get
                Return _updaterURL
            End Get
            Set(ByVal value As String)
                _updaterURL = value
            End Set
        End Property
        Private _releaseNotesURL As String = ""
        Public Property ReleaseNotesURL As String
            Get
                Return _releaseNotesURL
            End Get
            Set(ByVal value As String)
                _releaseNotesURL = value
            End Set
        End Property

        ''' <summary>
        ''' Exists only on this class. JalvarelGetProductInfoResponse has the other update fields
        ''' but no message.
        ''' </summary>
        Private _updateMessage As String = ""
        Public Property UpdateMessage As String
            Get
                Return _updateMessage
            End Get
            Set(value As String)
                _updateMessage = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Adds an outer RegisterItem key around the item, the same way ZALROVIOLoginRequest wraps its
    ''' login.
    ''' </summary>
    Public Class RegisterItemRequest
        Property RegisterItem As CustomerProductRegisteredItem
    End Class
    ''' <summary>
    ''' Registration payload wrapped by RegisterItemRequest. Every member defaults to "" or 0, so an
    ''' id that was never filled in reads 0.
    ''' </summary>
    Public Class CustomerProductRegisteredItem
        ''' <summary>
        ''' A plain Integer, while ZALROVIOLoginResponse.CustomerId is Integer?, so filling this
        ''' from a login response needs a HasValue check first.
        ''' </summary>
        Private _customer_id As Integer = 0
        Public Property Customer_id As Integer
            Get
                Return _customer_id
            End Get
            Set(ByVal value As Integer)
                _customer_id = value
            End Set
        End Property
        Private _product_id As Integer = 0
        Public Property Product_id As Integer
            Get
                Return _product_id
            End Get
            Set(ByVal value As Integer)
                _product_id = value
            End Set
        End Property
        ''' <summary>
        ''' Free text. Nothing here limits LicenseType to a set of values.
        ''' </summary>
        Private _licenseType As String = ""
        Public Property LicenseType As String
            Get
                Return _licenseType
            End Get
            Set(ByVal value As String)
                _licenseType = value
            End Set
        End Property
        Private _machineName As String = ""
        Public Property MachineName As String
            Get
                Return _machineName
            End Get
            Set(ByVal value As String)
                _machineName = value
            End Set
        End Property
        ''' <summary>
        ''' DatabaseName, DatabasePath and DatabaseCompanyName are independent strings, and nothing
        ''' here checks that they describe the same database.
        ''' </summary>
        Private _databaseName As String = ""
        Public Property DatabaseName As String
            Get
                Return _databaseName
            End Get
            Set(ByVal value As String)
                _databaseName = value
            End Set
        End Property
        Private _databasePath As String = ""
        Public Property DatabasePath As String
            Get
                Return _databasePath
            End Get
            Set(ByVal value As String)
                _databasePath = value
            End Set
        End Property
        Private _databaseCompanyName As String = ""
        Public Property DatabaseCompanyName As String
            Get
                Return _databaseCompanyName
            End Get
            Set(ByVal value As String)
                _databaseCompanyName = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A pair of ids, both 0 until set.
    ''' </summary>
    Public Class CustomerQuery

        Private _customer_id As Integer = 0
        Public Property Customer_id As Integer
            Get
                Return _customer_id
            End Get
            Set(ByVal value As Integer)
                _customer_id = value
            End Set
        End Property
        Private _query_id As Integer = 0
        Public Property Query_id As Integer
            Get
                Return _query_id
            End Get
            Set(ByVal value As Integer)
                _query_id = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Pairs a customer id and a product id with two strings, Entity and EntityName, each
    ''' defaulting to "".
    ''' </summary>
    Public Class AssignedEntity
        Private _customer_id As Integer = 0
        Public Property Customer_id As Integer
            Get
                Return _customer_id
            End Get
            Set(ByVal value As Integer)
                _customer_id = value
            End Set
        End Property
        Private _product_id As Integer = 0
        Public Property Product_id As Integer
            Get
                Return _product_id
            End Get
            Set(ByVal value As Integer)
                _product_id = value
            End Set
        End Property
        Private _entity As String = ""
        Public Property Entity As String
            Get
                Return _entity
            End Get
            Set(ByVal value As String)
                _entity = value
            End Set
        End Property
        Private _entityName As String = ""
        Public Property EntityName As String
            Get
                Return _entityName
            End Get
            Set(ByVal value As String)
                _entityName = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Same Code and Message defaults as InfoResponse, without inheriting from it.
    ''' </summary>
    Public Class JalvarelGetActiveInfoResponse
        Private _code As Integer = -1
        Public Property Code As Integer
            Get
                Return _code
            End Get
            Set(ByVal value As Integer)
                _code = value
            End Set
        End Property
        Private _message As String = ""
        Public Property Message As String
            Get
                Return _message
            End Get
            Set(value As String)
                _message = value
            End Set
        End Property
        ''' <summary>
        ''' Starts True, so a response whose IsActive was never assigned reads as active. Only an
        ''' explicit False makes it inactive.
        ''' </summary>
        Private _isActive As Boolean = True
        Public Property IsActive As Boolean
            Get
                Return _isActive
            End Get
            Set(ByVal value As Boolean)
                _isActive = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Close to ProductInfoResponse, but adds Accounting_Software and lacks ReleaseNotesURL and
    ''' UpdateMessage. The two are not related by inheritance.
    ''' </summary>
    Public Class JalvarelGetProductInfoResponse
        Private _code As Integer = -1
        Public Property Code As Integer
            Get
                Return _code
            End Get
            Set(ByVal value As Integer)
                _code = value
            End Set
        End Property
        Private _message As String = ""
        Public Property Message As String
            Get
                Return _message
            End Get
            Set(value As String)
                _message = value
            End Set
        End Property
        Private _currentVersion As String = ""
        Public Property CurrentVersion As String
            Get
                Return _currentVersion
            End Get
            Set(value As String)
                _currentVersion = value
            End Set
        End Property
        Private _criticalUpdate As Boolean = False
        Public Property CriticalUpdate As Boolean
            Get
                Return _criticalUpdate
            End Get
            Set(value As Boolean)
                _criticalUpdate = value
            End Set
        End Property
        Private _installURL As String = ""
        Public Property InstallURL As String
            Get
                Return _installURL
            End Get
            Set(value As String)
                _installURL = value
            End Set
        End Property
        Private _encryption_Key_URL As String = ""
        Public Property Encryption_Key_URL As String
            Get
                Return _encryption_Key_URL
            End Get
            Set(ByVal value As String)
                _encryption_Key_URL = value
            End Set
        End Property
        ''' <summary>
        ''' A String, matching JalvarelActivityItem.Accounting_Software, so the value copies across
        ''' without conversion.
        ''' </summary>
        Private _accounting_Software As String = ""
        Public Property Accounting_Software As String
            Get
                Return _accounting_Software
            End Get
            Set(value As String)
                _accounting_Software = value
            End Set
        End Property
        Private _updaterURL As String = ""
        Public Property UpdaterURL As String
            Get
                Return _updaterURL
            End Get
            Set(ByVal value As String)
                _updaterURL = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Response whose payload is a list of qbfiles entries alongside Code and Message.
    ''' </summary>
    Public Class JalvarelGetExtractorInfoResponse
        Private _code As Integer = -1
        Public Property Code As Integer
            Get
                Return _code
            End Get
            Set(ByVal value As Integer)
                _code = value
            End Set
        End Property
        Private _message As String = ""
        Public Property Message As String
            Get
                Return _message
            End Get
            Set(value As String)
                _message = value
            End Set
        End Property
        ''' <summary>
        ''' No initializer, so QbFiles is Nothing until assigned. A For Each over it on a fresh
        ''' instance throws NullReferenceException, so check for Nothing before iterating.
        ''' </summary>
        Private _qbFiles As List(Of qbfiles)
        Public Property QbFiles As List(Of qbfiles)
            Get
                Return _qbFiles
            End Get
            Set(ByVal value As List(Of qbfiles))
                _qbFiles = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One entry of JalvarelGetExtractorInfoResponse.QbFiles. The strings default to "",
    ''' No_Inv_Hist_Days to 0 and Test_Mode to True.
    ''' </summary>
    Public Class qbfiles
        Private _jalvarel_Product_Id As String = ""
        Public Property Jalvarel_Product_Id As String
            Get
                Return _jalvarel_Product_Id
            End Get
            Set(ByVal value As String)
                _jalvarel_Product_Id = value
            End Set
        End Property
        Private _ftp_Password As String = ""
        Public Property Ftp_Password As String
            Get
                Return _ftp_Password
            End Get
            Set(ByVal value As String)
                _ftp_Password = value
            End Set
        End Property
        Private _ftp_Address As String = ""
        Public Property Ftp_Address As String
            Get
                Return _ftp_Address
            End Get
            Set(ByVal value As String)
                _ftp_Address = value
            End Set
        End Property
        ''' <summary>
        ''' The port is text, not a number. Using it as a port needs a parse such as
        ''' Integer.TryParse, and the default "" fails that parse.
        ''' </summary>
        Private _ftp_port As String = ""
        Public Property Ftp_port As String
            Get
                Return _ftp_port
            End Get
            Set(ByVal value As String)
                _ftp_port = value
            End Set
        End Property
        Private _encryption_Key_Name As String = ""
        Public Property Encryption_Key_Name As String
            Get
                Return _encryption_Key_Name
            End Get
            Set(ByVal value As String)
                _encryption_Key_Name = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 0 when the field is left unset.
        ''' </summary>
        Private _no_Inv_Hist_Days As Integer = 0
        Public Property No_Inv_Hist_Days As Integer
            Get
                Return _no_Inv_Hist_Days
            End Get
            Set(ByVal value As Integer)
                _no_Inv_Hist_Days = value
            End Set
        End Property
        Private _ap_or_AR As String = ""
        Public Property Ap_or_AR As String
            Get
                Return _ap_or_AR
            End Get
            Set(ByVal value As String)
                _ap_or_AR = value
            End Set
        End Property
        ''' <summary>
        ''' A String here and on JalvarelActivityItem, so the value copies across unchanged.
        ''' </summary>
        Private _extractor_id As String = ""
        Public Property Extractor_id As String
            Get
                Return _extractor_id
            End Get
            Set(value As String)
                _extractor_id = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to True, so an entry whose Test_Mode is not set reads as test mode. Only an
        ''' explicit False turns it off.
        ''' </summary>
        Private _test_Mode As Boolean = True
        Public Property Test_Mode As Boolean
            Get
                Return _test_Mode
            End Get
            Set(ByVal value As Boolean)
                _test_Mode = value
            End Set
        End Property
        Private _jalvarel_Product_Name As String = ""
        Public Property Jalvarel_Product_Name As String
            Get
                Return _jalvarel_Product_Name
            End Get
            Set(ByVal value As String)
                _jalvarel_Product_Name = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Adds an outer JalvarelActivityItem key around the fields, the same way ProductActivity nests
    ''' its item.
    ''' </summary>
    Class JalvarelProductActivity
        ''' <summary>
        ''' Auto-property without an initializer, so it is Nothing until a JalvarelActivityItem is
        ''' assigned.
        ''' </summary>
        Property JalvarelActivityItem As JalvarelActivityItem
    End Class
    ''' <summary>
    ''' Auto-properties only: unset Integers read 0, strings read Nothing and UserLocalTime reads
    ''' DateTime.MinValue.
    ''' </summary>
    Class JalvarelActivityItem
        ''' <summary>
        ''' ZALROVIO_Product_ID and Jalvarel_Product_ID are separate ids, and one item carries both.
        ''' </summary>
        Property ZALROVIO_Product_ID As Integer
        ''' <summary>
        ''' Integer here, while qbfiles.Jalvarel_Product_Id is a String. Copying one into the other
        ''' needs a parse, which fails on non-numeric text.
        ''' </summary>
        Property Jalvarel_Product_ID As Integer
        Property User_id As String
        Property Extractor_id As String
        Property ComputerName As String
        Property UserLocalTime As DateTime
        Property ConnectedVersion As String
        Property Accounting_Software As String
        ''' <summary>
        ''' The brackets only escape the identifier; code still reads and writes the property as
        ''' Status.
        ''' </summary>
        Property [Status] As String

    End Class

    ''' <summary>
    ''' Adds ExcelMap and ExcelMapList to the Code and Message inherited from InfoResponse.
    ''' </summary>
    Class FileMapResponse
        Inherits InfoResponse
        ''' <summary>
        ''' ExcelMap and ExcelMapList both start as Nothing, and nothing here makes them exclusive.
        ''' Readers must check each for Nothing separately.
        ''' </summary>
        Private _excelMap As ExcelColumnMap = Nothing
        Public Property ExcelMap As ExcelColumnMap
            Get
                Return _excelMap
            End Get
            Set(ByVal value As ExcelColumnMap)
                _excelMap = value
            End Set
        End Property
        Private _excelMapList As List(Of ExcelColumnMap) = Nothing
        Public Property ExcelMapList As List(Of ExcelColumnMap)
            Get
                Return _excelMapList
            End Get
            Set(value As List(Of ExcelColumnMap))
                _excelMapList = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A fresh map has "" for Name, Workbook, Worksheet and HeaderText, Nothing for
    ''' HeaderExactMatch, 1 for HeaderRow and HeaderTextOccurrence, and "String" for DataType.
    ''' </summary>
    Class ExcelColumnMap
        Private _name As String = ""
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property
        Private _workbook As String = ""
        Public Property Workbook As String
            Get
                Return _workbook
            End Get
            Set(value As String)
                _workbook = value
            End Set
        End Property
        Private _worksheet As String = ""
        Public Property Worksheet As String
            Get
                Return _worksheet
            End Get
            Set(value As String)
                _worksheet = value
            End Set
        End Property
        Private _headerText As String = ""
        Public Property HeaderText As String
            Get
                Return _headerText
            End Get
            Set(value As String)
                _headerText = value
            End Set
        End Property
        ''' <summary>
        ''' Boolean? with no initializer, so it has three states: Nothing, True and False. An If
        ''' test on Nothing acts like False, so code that must tell "unset" from an explicit False
        ''' uses HasValue.
        ''' </summary>
        Private _headerExactMatch As Boolean?
        Public Property HeaderExactMatch As Boolean?
            Get
                Return _headerExactMatch
            End Get
            Set(value As Boolean?)
                _headerExactMatch = value
            End Set
        End Property
        ''' <summary>
        ''' HeaderRow and HeaderTextOccurrence start at 1 rather than Nothing, so HasValue is True
        ''' on a fresh map. They read Nothing only if a caller assigns it.
        ''' </summary>
        Private _headerRow As Integer? = 1
        Public Property HeaderRow As Integer?
            Get
                Return _headerRow
            End Get
            Set(value As Integer?)
                _headerRow = value
            End Set
        End Property
        Private _headerTextOccurrence As Integer? = 1
        Public Property HeaderTextOccurrence As Integer?
            Get
                Return _headerTextOccurrence
            End Get
            Set(value As Integer?)
                _headerTextOccurrence = value
            End Set
        End Property
        ''' <summary>
        ''' Held as text and defaulting to "String". Nothing here checks DataType against a fixed
        ''' list.
        ''' </summary>
        Private _dataType As String = "String"
        Public Property DataType As String
            Get
                Return _dataType
            End Get
            Set(value As String)
                _dataType = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same pattern as FileMapResponse: a single TreezDataset and a list of them, both Nothing by
    ''' default, on top of the inherited Code and Message.
    ''' </summary>
    Class TreezDatasetResponse
        Inherits InfoResponse
        Private _treezDataset As TreezDataset = Nothing
        Public Property TreezDataset As TreezDataset
            Get
                Return _treezDataset
            End Get
            Set(value As TreezDataset)
                _treezDataset = value
            End Set
        End Property
        Private _treezDatasetList As List(Of TreezDataset) = Nothing
        Public Property TreezDatasetList As List(Of TreezDataset)
            Get
                Return _treezDatasetList
            End Get
            Set(value As List(Of TreezDataset))
                _treezDatasetList = value
            End Set
        End Property
    End Class
    Class TreezDataset

        'TreezDataset
        '   Name
        '   Id
        '   PreviousId
        '   EffectiveDate
        Private _name As String = ""
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property
        ''' <summary>
        ''' Id and PreviousId are both Guid? with Nothing defaults. Because they share a type, one
        ''' dataset's Id can be stored in another's PreviousId without conversion.
        ''' </summary>
        Private _id As Guid? = Nothing
        Public Property Id As Guid?
            Get
                Return _id
            End Get
            Set(value As Guid?)
                _id = value
            End Set
        End Property
        Private _previousId As Guid? = Nothing
        Public Property PreviousId As Guid?
            Get
                Return _previousId
            End Get
            Set(value As Guid?)
                _previousId = value
            End Set
        End Property
        ''' <summary>
        ''' Nullable with a Nothing default, so an unset EffectiveDate is distinct from
        ''' DateTime.MinValue. Checking HasValue tells the two apart.
        ''' </summary>
        Private _effectiveDate As DateTime? = Nothing
        Public Property EffectiveDate As DateTime?
            Get
                Return _effectiveDate
            End Get
            Set(value As DateTime?)
                _effectiveDate = value
            End Set
        End Property


    End Class


End Class
