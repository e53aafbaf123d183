' Stand-in for the maker's QuickBooks SDK helper (QBSDKHelperV2) and for QuickBooks Desktop itself,
' neither of which can be had here. A company file is an XML file: its root holds the company and
' host product names, its children the list entries (Account, Customer, Vendor, Class and the item
' kinds) and the transactions written into it. Only the members that Blaze to QBD calls are here.
Imports System.IO
Imports System.Xml.Serialization

Namespace QBSDKHelper

    Public Enum ActiveStatus
        ActiveOnly
        InactiveOnly
        All
    End Enum

    Public Class ConnectionInfo
        ''' <summary>True: open the file QuickBooks has open, named by QB_OPEN_COMPANY_FILE.</summary>
        Public Property UseCurrentOpenQBFile As Boolean
        Public Property QbFileAndPath As String
    End Class

    Public Class QBResponse
        Public Property isValidResponse As Boolean = True
        Public Property StatusMessage As String = ""
    End Class

    Public Class QBConnection
        Private _fileName As String
        Private _document As XDocument

        ''' <summary>
        ''' Fails with an exception when QuickBooks has no file open; a file that does not exist
        ''' leaves the connection invalid.
        ''' </summary>
        Public Sub Open(connInfo As ConnectionInfo)
            Close()
            Dim fileName As String = connInfo.QbFileAndPath
            If connInfo.UseCurrentOpenQBFile Then
                fileName = Environment.GetEnvironmentVariable("QB_OPEN_COMPANY_FILE")
                If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then
                    Throw New Exception("Could not open the file: the QuickBooks company data file is not open.")
                End If
            End If
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then Exit Sub
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                _document = XDocument.Load(stream)
            End Using
            _fileName = fileName
        End Sub

        Public Function isValidQBConnection(connInfo As ConnectionInfo) As Boolean
            Return _document IsNot Nothing
        End Function

        ''' <summary>The open company file, or Nothing when none is open.</summary>
        Public Function CurrentQBCompanyFileName() As String
            Return _fileName
        End Function

        Public Sub Close()
            _document = Nothing
            _fileName = Nothing
        End Sub

        Friend Function Root(ByRef response As QBResponse) As XElement
            response = New QBResponse
            If _document Is Nothing Then
                response.isValidResponse = False
                response.StatusMessage = "There is no open connection to a QuickBooks company file."
                Return Nothing
            End If
            Return _document.Root
        End Function

        Friend Sub Save()
            Using stream As New FileStream(_fileName, FileMode.Create, FileAccess.Write)
                _document.Save(stream)
            End Using
        End Sub

        Friend Shared Function Fail(response As QBResponse, message As String) As Boolean
            response.isValidResponse = False
            response.StatusMessage = message
            Return False
        End Function
    End Class

    Public Class Company
        Public Property CompanyName As String
    End Class

    Public Class CompanyQuery
        Public Function GetCompany(conn As QBConnection, ByRef response As QBResponse) As Company
            Dim root = conn.Root(response)
            If root Is Nothing Then Return Nothing
            Return New Company With {.CompanyName = CStr(root.Attribute("CompanyName"))}
        End Function
    End Class

    Public Class Host
        Public Property ProductName As String
    End Class

    Public Class HostQuery
        Public Function GetHostQuery(conn As QBConnection, ByRef response As QBResponse) As Host
            Dim root = conn.Root(response)
            If root Is Nothing Then Return Nothing
            Return New Host With {.ProductName = CStr(root.Attribute("ProductName"))}
        End Function
    End Class

#Region "Lists"

    Public Class QBListItem
        <XmlAttribute> Public Property ListID As String
        <XmlAttribute> Public Property Name As String
        <XmlAttribute> Public Property FullName As String
        <XmlAttribute> Public Property IsActive As Boolean = True

        Public Overrides Function ToString() As String
            Return FullName
        End Function
    End Class

    Public Class Account
        Inherits QBListItem
        <XmlAttribute> Public Property AccountType As String
        <XmlAttribute> Public Property AccountNumber As String

        <XmlIgnore> Public ReadOnly Property AccountNumberName As String
            Get
                If String.IsNullOrEmpty(AccountNumber) Then Return FullName
                Return AccountNumber & " · " & FullName
            End Get
        End Property
    End Class

    Public Class Customer
        Inherits QBListItem
    End Class

    Public Class [Class]
        Inherits QBListItem
    End Class

    Public Class ItemOtherCharge
        Inherits QBListItem
    End Class

    Public Class ItemPayment
        Inherits QBListItem
    End Class

    Public Class ItemSubtotal
        Inherits QBListItem
    End Class

    Public Class ItemDiscount
        Inherits QBListItem
    End Class

    Public Class DataExtDef
    End Class

    Public Class Vendor
        Inherits QBListItem

        ''' <summary>Adds the vendor and returns its new ListID; QuickBooks takes names of up to 41
        ''' characters, without a colon, used by no other vendor.</summary>
        Public Function Add(conn As QBConnection, ByRef response As QBResponse) As String
            Dim root = conn.Root(response)
            If root Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(Name) Then QBConnection.Fail(response, "The vendor name is required.") : Return Nothing
            If Name.Length > 41 OrElse Name.Contains(":") Then
                QBConnection.Fail(response, "The vendor name """ & Name & """ is longer than 41 characters or holds a colon.")
                Return Nothing
            End If
            ' Only other Vendor entries are checked for the name in this stub; QuickBooks also
            ' refuses a name that a customer, employee or other name already uses.
            If root.Elements("Vendor").Any(Function(v) String.Equals(CStr(v.Attribute("Name")), Name, StringComparison.OrdinalIgnoreCase)) Then
                QBConnection.Fail(response, "The name """ & Name & """ of the list element is already in use.")
                Return Nothing
            End If
            ' The stub gives the vendor an uppercase GUID as its ListID; QuickBooks itself gives
            ' ListIDs made of two hyphen-joined parts, not GUIDs.
            ListID = Guid.NewGuid().ToString().ToUpper()
            FullName = Name
            root.Add(XmlData.ToElement(Me))
            conn.Save()
            Return ListID
        End Function
    End Class

    ''' <summary>
    ''' Finds list entries of one kind. With ListIDs or full names given, those entries are found
    ''' whatever their status (full names in any case); otherwise the active status filters.
    ''' </summary>
    Public Class ListQuery(Of T As QBListItem)
        Public Property ActiveStatus As ActiveStatus = ActiveStatus.ActiveOnly
        Public ReadOnly Property ListIDList As New List(Of String)
        Public ReadOnly Property FullNameList As New List(Of String)

        Protected Overridable Function Matches(item As T) As Boolean
            If ListIDList.Count > 0 OrElse FullNameList.Count > 0 Then
                Return ListIDList.Contains(item.ListID) OrElse
                    FullNameList.Any(Function(n) String.Equals(n, item.FullName, StringComparison.OrdinalIgnoreCase))
            End If
            Return ActiveStatus = ActiveStatus.All OrElse item.IsActive = (ActiveStatus = ActiveStatus.ActiveOnly)
        End Function

        Public Function Query(conn As QBConnection, ByRef response As QBResponse) As List(Of T)
            Dim root = conn.Root(response)
            If root Is Nothing Then Return New List(Of T)
            Return root.Elements(GetType(T).Name).Select(Function(e) CType(XmlData.FromElement(e), T)).Where(AddressOf Matches).ToList()
        End Function

        ''' <summary>The first match; none gives an invalid response and an empty entry.</summary>
        Public Function QuerySingle(conn As QBConnection, ByRef response As QBResponse) As T
            Dim found = Query(conn, response)
            If found.Count > 0 Then Return found(0)
            If response.isValidResponse Then QBConnection.Fail(response, "A query request did not find a matching object in QuickBooks.")
            Return CType(Activator.CreateInstance(GetType(T)), T)
        End Function
    End Class

    Public Class AccountQuery
        Inherits ListQuery(Of Account)
        Public ReadOnly Property AccountTypeList As New List(Of String)

        Protected Overrides Function Matches(item As Account) As Boolean
            Return MyBase.Matches(item) AndAlso (AccountTypeList.Count = 0 OrElse AccountTypeList.Contains(item.AccountType))
        End Function
    End Class

    Public Class CustomerQuery
        Inherits ListQuery(Of Customer)
    End Class

    Public Class ClassQuery
        Inherits ListQuery(Of [Class])
    End Class

    Public Class VendorQuery
        Inherits ListQuery(Of Vendor)
    End Class

    Public Class ItemOtherChargeQuery
        Inherits ListQuery(Of ItemOtherCharge)
    End Class

    Public Class ItemPaymentQuery
        Inherits ListQuery(Of ItemPayment)
    End Class

    Public Class ItemSubtotalQuery
        Inherits ListQuery(Of ItemSubtotal)
    End Class

    Public Class ItemDiscountQuery
        Inherits ListQuery(Of ItemDiscount)
    End Class

#End Region

#Region "Transactions"

    Public Class TxnLine
        <XmlAttribute> Public Property ItemListID As String
        <XmlAttribute> Public Property AccountListID As String
        <XmlAttribute> Public Property Desc As String
        <XmlAttribute> Public Property Amount As Decimal
        ''' <summary>Journal entry lines: True for a debit, False for a credit.</summary>
        <XmlAttribute> Public Property IsDebit As Boolean
    End Class

    ''' <summary>A transaction written into the company file; Add gives it a generated TxnID.</summary>
    Public MustInherit Class Transaction
        <XmlAttribute> Public Property TxnID As String
        <XmlAttribute(DataType:="date")> Public Property TxnDate As Date
        <XmlAttribute> Public Property RefNumber As String
        <XmlAttribute> Public Property Memo As String
        <XmlElement("Line")> Public Property Lines As New List(Of TxnLine)

        ''' <summary>The lines' references; a line names an item or an account.</summary>
        Protected Overridable Function Required() As List(Of KeyValuePair(Of String, String))
            Dim refs As New List(Of KeyValuePair(Of String, String))
            If Lines.Count = 0 Then refs.Add(New KeyValuePair(Of String, String)("transaction line", Nothing))
            For Each line In Lines
                If line.ItemListID Is Nothing Then
                    refs.Add(New KeyValuePair(Of String, String)("line account", line.AccountListID))
                Else
                    refs.Add(New KeyValuePair(Of String, String)("line item", line.ItemListID))
                End If
            Next
            Return refs
        End Function

        Protected Overridable Function OptionalRefs() As List(Of String)
            Return New List(Of String)
        End Function

        ''' <summary>Writes the transaction and returns its TxnID. A missing required reference or
        ''' any unknown ListID gives an invalid response, and nothing is written.</summary>
        Public Function Add(conn As QBConnection, ByRef response As QBResponse) As String
            Dim root = conn.Root(response)
            If root Is Nothing Then Return Nothing
            Dim known As New HashSet(Of String)(root.Elements().Select(Function(e) CStr(e.Attribute("ListID"))).Where(Function(id) id IsNot Nothing))
            For Each ref In Required()
                If String.IsNullOrEmpty(ref.Value) Then QBConnection.Fail(response, "The " & ref.Key & " of the " & Me.GetType().Name & " is required.") : Return Nothing
            Next
            For Each id In Required().Select(Function(r) r.Value).Concat(OptionalRefs())
                If Not String.IsNullOrEmpty(id) AndAlso Not known.Contains(id) Then
                    QBConnection.Fail(response, "Invalid argument. The specified record does not exist in the list: ListID """ & id & """.")
                    Return Nothing
                End If
            Next
            ' Like ListIDs in this stub, the TxnID is an uppercase GUID, unlike the two-part
            ' hyphenated TxnIDs that QuickBooks gives.
            TxnID = Guid.NewGuid().ToString().ToUpper()
            root.Add(XmlData.ToElement(Me))
            conn.Save()
            Return TxnID
        End Function

        ''' <summary>Removes this transaction (by its TxnID) from the company file.</summary>
        Public Function Delete(conn As QBConnection, ByRef response As QBResponse) As Boolean
            Dim root = conn.Root(response)
            If root Is Nothing Then Return False
            Dim found = root.Elements(Me.GetType().Name).FirstOrDefault(Function(e) CStr(e.Attribute("TxnID")) = TxnID)
            If found Is Nothing Then Return QBConnection.Fail(response, "The transaction " & TxnID & " does not exist.")
            found.Remove()
            conn.Save()
            Return True
        End Function
    End Class

    Public Class SalesReceipt
        Inherits Transaction
        <XmlAttribute> Public Property CustomerListID As String
        <XmlAttribute> Public Property ClassListID As String

        Protected Overrides Function Required() As List(Of KeyValuePair(Of String, String))
            Dim refs = MyBase.Required()
            refs.Insert(0, New KeyValuePair(Of String, String)("customer", CustomerListID))
            Return refs
        End Function

        Protected Overrides Function OptionalRefs() As List(Of String)
            Return New List(Of String) From {ClassListID}
        End Function
    End Class

    ''' <summary>
    ''' This stub does not compare debit and credit totals, so an unbalanced journal entry is
    ''' written; QuickBooks refuses a journal entry whose debits and credits differ.
    ''' </summary>
    Public Class JournalEntry
        Inherits Transaction
    End Class

    Public Class Bill
        Inherits Transaction
        <XmlAttribute> Public Property VendorListID As String
        <XmlAttribute> Public Property APAccountListID As String

        Protected Overrides Function Required() As List(Of KeyValuePair(Of String, String))
            Dim refs = MyBase.Required()
            refs.Insert(0, New KeyValuePair(Of String, String)("vendor", VendorListID))
            ' The stub requires the A/P account. In a QuickBooks bill add it may be left out, and
            ' the default accounts payable account is then used.
            refs.Insert(1, New KeyValuePair(Of String, String)("A/P account", APAccountListID))
            Return refs
        End Function
    End Class

    Public Class VendorCredit
        Inherits Bill
    End Class

    ''' <summary>Finds the transactions of one type (SalesReceipt, JournalEntry, Bill or
    ''' VendorCredit) dated from FromTxnDate through ToTxnDate.</summary>
    Public Class TransactionQuery
        Public Property TxnType As String
        Public Property FromTxnDate As Date = Date.MinValue
        Public Property ToTxnDate As Date = Date.MaxValue

        Public Function Query(conn As QBConnection, ByRef response As QBResponse) As List(Of Transaction)
            Dim root = conn.Root(response)
            If root Is Nothing Then Return New List(Of Transaction)
            Return root.Elements(TxnType).Select(Function(e) CType(XmlData.FromElement(e), Transaction)).
                Where(Function(t) t.TxnDate >= FromTxnDate.Date AndAlso t.TxnDate <= ToTxnDate.Date).ToList()
        End Function
    End Class

#End Region

    ''' <summary>Turns entries and transactions into company file elements and back; the element
    ''' name is the type's name.</summary>
    Friend Module XmlData
        Private ReadOnly serializers As New Dictionary(Of Type, XmlSerializer)

        Private Function SerializerFor(type As Type) As XmlSerializer
            SyncLock serializers
                If Not serializers.ContainsKey(type) Then serializers(type) = New XmlSerializer(type)
                Return serializers(type)
            End SyncLock
        End Function

        Friend Function ToElement(item As Object) As XElement
            Dim doc As New XDocument
            Using writer = doc.CreateWriter()
                Dim noNamespaces As New XmlSerializerNamespaces()
                noNamespaces.Add("", "")
                SerializerFor(item.GetType()).Serialize(writer, item, noNamespaces)
            End Using
            Return doc.Root
        End Function

        Friend Function FromElement(element As XElement) As Object
            Dim type = GetType(XmlData).Assembly.GetType(GetType(XmlData).Namespace & "." & element.Name.LocalName)
            Using reader = element.CreateReader()
                Return SerializerFor(type).Deserialize(reader)
            End Using
        End Function
    End Module

End Namespace
