Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The application's settings as they are kept in the shared folder's settings XML
''' (&lt;ProductName&gt;.XML): the general options, the QuickBooks files and the Blaze entities.
''' </summary>
Public Class AppClassHelper

    ''' <summary>
    ''' Root object that XmlSerializer writes to and reads from the settings XML; only its public
    ''' read/write properties are kept in the file.
    ''' </summary>
    Public Class AppSettings
        ''' <summary>
        ''' EstablishFoldersAndFiles deletes .log files last written before today minus this many
        ''' days, so 30 keeps about a month of logs; 0 or less keeps every log.
        ''' </summary>
        Public Property LogFileRetention As Integer
        Public Property TrxLogging As Boolean
        ''' <summary>
        ''' Both lists start empty, so a fresh object never holds Nothing here; loading replaces
        ''' them with the stored lists.
        ''' </summary>
        Public Property QBFileInfoList As New List(Of QBFileInfo)
        Public Property BlazeEntitySettings As New List(Of BlazeEntity)

        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor, and declaring New(folder)
        ''' removes the implicit one.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>Loads the settings XML from the folder; with none there, the defaults stand.</summary>
        Public Sub New(folder As String)
            ' Same name EstablishFoldersAndFiles builds for strXMLAppSettingsFullFileName, so
            ' saving to that name is read back here.
            Dim fileName As String = BuildFullFilename(folder, My.Application.Info.ProductName & ".XML", "\")
            If File.Exists(fileName) Then
                ' A constructor cannot replace Me, so the stored values are copied across; the
                ' lists are taken over by reference, not copied.
                Dim stored As AppSettings = Deserialize(Of AppSettings)(fileName)
                LogFileRetention = stored.LogFileRetention
                TrxLogging = stored.TrxLogging
                QBFileInfoList = stored.QBFileInfoList
                BlazeEntitySettings = stored.BlazeEntitySettings
            End If
        End Sub

        Public Sub Save(fileName As String)
            ' False overwrites the whole file rather than appending, and any IO or serializer
            ' error reaches the caller.
            Using writer As New StreamWriter(fileName, False)
                Dim serializer As New XmlSerializer(GetType(AppSettings))
                serializer.Serialize(writer, Me)
            End Using
        End Sub

        ''' <summary>The QuickBooks file with this Id, or an empty entry when there is none.</summary>
        Public Function GetQBFile(id As Guid?) As QBFileInfo
            ' Nullable.Equals counts two Nothing Ids as equal, so a Nothing id matches the first
            ' entry without an Id.
            Dim found As QBFileInfo = QBFileInfoList.FirstOrDefault(Function(x) Nullable.Equals(x.Id, id))
            ' The fallback is not added to the list, and its Active starts True.
            If found Is Nothing Then found = New QBFileInfo
            Return found
        End Function
    End Class

    Public Class QBFileInfo
        Public Property Id As Guid?
        Public Property QBCompanyname As String
        Public Property QBPathOrRealm As String
        Public Property QBVersion As String
        Public Property ReportingUser As String
        Public Property ReportingPassword As String
        Public Property AuthTicket As String
        Public Property RefreshToken As String
        ''' <summary>
        ''' Defaults to True, so an entry whose XML lacks this element loads as active.
        ''' </summary>
        Public Property Active As Boolean = True
    End Class

    ''' <summary>One Blaze shop (location) and how it is written into its QuickBooks file.</summary>
    Public Class BlazeEntity
        Public Property Id As Guid?
        Public Property EntityName As String
        Public Property ShopKey As String
        Public Property ShopKeyValid As Boolean
        Public Property QBFullFileName As String
        Public Property QBClassID As String

        ''' <summary>
        ''' SetEntityFromEntry stores these as dates only, and ResetEntity uses each picker's
        ''' MinDate as the blank value.
        ''' </summary>
        Public Property ReceiptLastProcessed As Date
        Public Property BillLastProcessed As Date
        Public Property BillCreditLastProcessed As Date
        Public Property DropLastProcessed As Date
        Public Property InvAdjustLastProcessed As Date

        ''' <summary>
        ''' Nullable so an entry read from XML without these elements keeps Nothing;
        ''' SetEntityFromEntry always sets True or False.
        ''' </summary>
        Public Property ExciseInCOGS As Boolean?
        Public Property ShowDiscount As Boolean?
        Public Property ShowReturn As Boolean?
        Public Property ShowRoundUp As Boolean?
        Public Property SeparateTax As Boolean?
        Public Property ExciseinSaleAmount As Boolean?
        Public Property DetailSalesCOGS As Boolean?
        Public Property BreakoutAdultMedical As Boolean?
        Public Property GroupAdultMedicalBy As String
        Public Property GroupMedicalThirdPartyBy As String

        Public Property QBReceiptCustomerItemID As String
        Public Property QBDepositToAccountID As String
        Public Property QBSubtotalItemID As String
        Public Property QBLoyaltyItemID As String
        Public Property QbCardFeesItemID As String
        Public Property QbDeliveryFeesItemID As String
        Public Property QbCreditItemID As String
        Public Property QbAdjustmentItemID As String
        Public Property QBTotalSalesOffsetItemID As String
        Public Property QbAdjItemID As String
        Public Property QbTipsItemID As String
        Public Property QbDeliveryDiscountItemID As String
        Public Property QBDiscountItemID As String
        Public Property QBReturnItemID As String
        Public Property QbRoundUpItemID As String

        ''' <summary>
        ''' These bill fields are filled only while processingBills is on; otherwise both snapshots
        ''' keep Nothing and compare equal.
        ''' </summary>
        Public Property QBBillAPAccountID As String
        Public Property QBBillExciseCOGSAccountID As String
        Public Property QbBillFeesAccountID As String
        Public Property QBBillOverrideAccountID As String
        Public Property AlwaysUsePONo As Boolean?
        Public Property BillDate As String

        ''' <summary>
        ''' Set only while processingCashDrop is on, while the two inventory-adjustment accounts
        ''' below are always read from their combos.
        ''' </summary>
        Public Property QBDropClearingAccountID As String
        Public Property QBInvAdjustInvAssetAccountID As String
        Public Property QBInvAdjustCOGSAccountID As String

        ''' <summary>
        ''' No initializer, so these can be Nothing after loading; panEntity_Validating treats
        ''' Nothing and an empty list as the same.
        ''' </summary>
        Public Property PaymentItemXref As List(Of PaymentXref)
        ''' <summary>
        ''' SetEntityFromEntry never fills this or PaymentItemXref; ResetEntity gives both snapshots
        ''' empty lists instead.
        ''' </summary>
        Public Property TaxItemXref As List(Of BlazeXref)
        Public Property ProductXref As List(Of ProductXref)
        Public Property CashDropXref As List(Of BlazeXref)
        Public Property InvAdjustXref As List(Of BlazeXref)
    End Class

    ''' <summary>A Blaze value mapped to a QuickBooks list entry.</summary>
    Public Class BlazeXref
        Public Property Include As Boolean
        ''' <summary>
        ''' Trimmed when read from the grid; lists are sorted and compared on this value
        ''' upper-cased, so case alone does not reorder them.
        ''' </summary>
        Public Property BlazeValue As String
        Public Property QBListID As String
    End Class

    ''' <summary>A Blaze payment type mapped to its QuickBooks payment, offset and refund items.</summary>
    Public Class PaymentXref
        ''' <summary>
        ''' The sort key panEntity_Validating uses before comparing payment mappings pair by pair.
        ''' </summary>
        Public Property BlazeValue As String
        Public Property QBPaymentItemListID As String
        Public Property QBPaymentOffsetListID As String
        Public Property QbRefundItemListID As String
    End Class

    ''' <summary>A Blaze product type mapped to its inventory asset and cost of goods sold accounts.</summary>
    Public Class ProductXref
        Public Property BlazeValue As String
        Public Property QbInventoryAssetListID As String
        Public Property QbCostOfGoodsSoldListID As String
    End Class

End Class
