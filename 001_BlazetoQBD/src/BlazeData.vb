''' <summary>
''' Holds a flat set of settings and bookkeeping values as private fields. Each field is exposed
''' through a read/write property that simply passes the value through, with no validation,
''' conversion or side effects. The values fall into sections for orders, order line items, returns,
''' return line items, PO data, PO line items and taxes. Apart from workbook names and header and
''' last row numbers, each section pairs a String field with an Integer field of the same name plus
''' an Idx suffix. The class does no work of its own: callers fill it through the setters and read
''' it back, and a getter read before its setter returns the field's default.
''' </summary>
Public Class BlazeData
#Region "Fields"
    ''' <summary>
    ''' There is no constructor, so this String stays Nothing until FileNameFilter is assigned; code
    ''' that calls string methods on it before then gets a NullReferenceException.
    ''' </summary>
    Private _fileNameFilter As String
    ''' <summary>
    ''' No constructor creates this list, so it is Nothing on a new instance. Calling Add through
    ''' ArchiveList before a list is assigned throws a NullReferenceException.
    ''' </summary>
    Private _archiveList As List(Of String)
    ''' <summary>
    ''' The setter stores the caller's list reference rather than a copy, because List(Of String) is
    ''' a reference type. Later changes the caller makes to that list show through DirList, and
    ''' changes made through DirList reach the caller.
    ''' </summary>
    Private _dirList As List(Of String)
    ''' <summary>
    ''' The class never appends to or clears this list. Any build-up or reset of entries is done by
    ''' callers through the shared reference, and a fresh instance holds Nothing rather than an
    ''' empty list.
    ''' </summary>
    Private _validationErrors As List(Of String)
    ''' <summary>
    ''' Date is a value type, so this field starts at Date.MinValue rather than Nothing. Assigning
    ''' Nothing to the property in VB also yields Date.MinValue, so readers cannot tell an unset
    ''' value from one reset to Nothing.
    ''' </summary>
    Private _lastProcessDate As Date

    'Orders Data
    Private _ordersBaseWorkbook As String
    ''' <summary>
    ''' This is stored separately from _ordersBaseWorkbook; nothing here relates the two names or
    ''' checks that either is non-empty.
    ''' </summary>
    Private _ordersDBWorkbook As String
    ''' <summary>
    ''' This Integer defaults to 0 on a new instance, and nothing here checks that it is positive or
    ''' below _ordersDataLastRow.
    ''' </summary>
    Private _ordersDataHeaderRow As Integer
    ''' <summary>
    ''' This is stored exactly as given, and no row count is derived from it inside the class. On a
    ''' fresh instance both this and the header row read 0.
    ''' </summary>
    Private _ordersDataLastRow As Integer
    ''' <summary>
    ''' This is the String half of a name/Idx pair. The class never derives _ordersDataTxnDateIdx
    ''' from it or the reverse, so a caller that changes one must also set the other itself.
    ''' </summary>
    Private _ordersDataTxnDate As String
    ''' <summary>
    ''' The default is 0, which cannot be told apart from an explicitly stored 0. A reader cannot
    ''' use this property alone to tell whether the index was ever set.
    ''' </summary>
    Private _ordersDataTxnDateIdx As Integer
    Private _ordersDataStatus As String
    ''' <summary>
    ''' Like every Idx field here, this accepts any Integer, including negative values. Whether it
    ''' is 0-based or 1-based is decided by the code that reads it, not here.
    ''' </summary>
    Private _ordersDataStatusIdx As Integer
    Private _ordersDataSubtotal As String
    Private _ordersDataSubtotalIdx As Integer
    Private _ordersDataCredits As String
    Private _ordersDataCreditsIdx As Integer
    Private _ordersDataAdjustments As String
    Private _ordersDataAdjustmentsIdx As Integer
    Private _ordersDataOrderDiscounts As String
    Private _ordersDataOrderDiscountsIdx As Integer
    Private _ordersDataLineDiscounts As String
    Private _ordersDataLineDiscountsIdx As Integer
    Private _ordersDataLoyalty As String
    Private _ordersDataLoyaltyIdx As Integer
    Private _ordersDataFees As String
    Private _ordersDataFeesIdx As Integer
    Private _ordersDataTotalTax As String
    Private _ordersDataTotalTaxIdx As Integer
    Private _ordersDataGrandTotal As String
    Private _ordersDataGrandTotalIdx As Integer
    Private _ordersDataPaymentType As String
    Private _ordersDataPaymentTypeIdx As Integer
    Private _ordersDataOrderCOGS As String
    ''' <summary>
    ''' This is the last pair of the order data section. Adding a new column to the section means
    ''' adding another String/Integer field pair and two matching properties; nothing else in the
    ''' class lists the pairs.
    ''' </summary>
    Private _ordersDataOrderCOGSIdx As Integer

    'Orders Line Items
    Private _ordersLineItemsHeaderRow As Integer
    ''' <summary>
    ''' This is kept independent of _ordersDataLastRow. The two order sections carry separate row
    ''' bounds even though _ordersDBWorkbook and _ordersBaseWorkbook are the only workbook names for
    ''' orders.
    ''' </summary>
    Private _ordersLineItemsLastRow As Integer
    Private _ordersLineItemsOrderID As String
    ''' <summary>
    ''' The same name/Idx pairing rule applies: the String and the Integer are never synchronised by
    ''' this class.
    ''' </summary>
    Private _ordersLineItemsOrderIDIdx As Integer
    Private _ordersLineItemsTxnDate As String
    Private _ordersLineItemsTxnDateIdx As Integer
    Private _ordersLineItemsStatus As String
    Private _ordersLineItemsStatusIdx As Integer
    Private _ordersLineItemsProductType As String
    Private _ordersLineItemsProductTypeIdx As Integer
    Private _ordersLineItemsLineSales As String
    Private _ordersLineItemsLineSalesIdx As Integer
    Private _ordersLineItemsLineDiscount As String
    Private _ordersLineItemsLineDiscountIdx As Integer
    Private _ordersLineItemsLineCOGS As String
    ''' <summary>
    ''' This is the final pair in the order line item section. Its String starts as Nothing and its
    ''' Idx as 0 until callers assign them.
    ''' </summary>
    Private _ordersLineItemsLineCOGSIdx As Integer

    'Returns Data
    Private _returnsBaseWorkbook As String
    ''' <summary>
    ''' This is the DB workbook name for the returns section. It is independent of the orders
    ''' workbook names, so the two sections can point at the same or different names without
    ''' conflict here.
    ''' </summary>
    Private _returnsDBWorkbook As String
    Private _returnsReturnsHeaderRow As Integer
    ''' <summary>
    ''' The returns section has its own header and last row, both defaulting to 0. No ordering
    ''' between them is enforced.
    ''' </summary>
    Private _returnsReturnsLastRow As Integer
    Private _returnsReturnsReturnID As String
    Private _returnsReturnsReturnIDIdx As Integer
    Private _returnsReturnsTxnDate As String
    Private _returnsReturnsTxnDateIdx As Integer
    Private _returnsReturnsSubtotal As String
    Private _returnsReturnsSubtotalIdx As Integer
    Private _returnsReturnsCredits As String
    Private _returnsReturnsCreditsIdx As Integer
    Private _returnsReturnsAdjustments As String
    Private _returnsReturnsAdjustmentsIdx As Integer
    Private _returnsReturnsDiscounts As String
    Private _returnsReturnsDiscountsIdx As Integer
    Private _returnsReturnsLoyalty As String
    Private _returnsReturnsLoyaltyIdx As Integer
    Private _returnsReturnsFinalTotal As String
    Private _returnsReturnsFinalTotalIdx As Integer
    Private _returnsReturnsPaymentType As String
    Private _returnsReturnsPaymentTypeIdx As Integer
    Private _returnsReturnsRefundType As String
    Private _returnsReturnsRefundTypeIdx As Integer
    Private _returnsReturnsOrderCOGS As String
    ''' <summary>
    ''' This closes the returns section's pairs. Like the rest, it is a plain Integer that holds
    ''' whatever was last assigned.
    ''' </summary>
    Private _returnsReturnsOrderCOGSIdx As Integer

    'Returns Line Items
    Private _returnsLineItemsHeaderRow As Integer
    ''' <summary>
    ''' This is separate from _returnsReturnsLastRow. Updating one row bound leaves the other
    ''' unchanged.
    ''' </summary>
    Private _returnsLineItemsLastRow As Integer
    Private _returnsLineItemsReturnID As String
    Private _returnsLineItemsReturnIDIdx As Integer
    Private _returnsLineItemsTxnDate As String
    Private _returnsLineItemsTxnDateIdx As Integer
    Private _returnsLineItemsProductType As String
    Private _returnsLineItemsProductTypeIdx As Integer
    Private _returnsLineItemsReturnType As String
    Private _returnsLineItemsReturnTypeIdx As Integer
    Private _returnsLineItemsLineQuantity As String
    Private _returnsLineItemsLineQuantityIdx As Integer
    Private _returnsLineItemsUnitPrice As String
    Private _returnsLineItemsUnitPriceIdx As Integer
    Private _returnsLineItemsLineCOGS As String
    ''' <summary>
    ''' This is the last returns line item pair. A new instance reports Nothing for
    ''' _returnsLineItemsLineCOGS and 0 for this index.
    ''' </summary>
    Private _returnsLineItemsLineCOGSIdx As Integer

    'PO Data
    Private _poBaseWorkbook As String
    ''' <summary>
    ''' The PO section keeps its own base and DB workbook names alongside its own row bounds,
    ''' following the same layout as the orders and returns sections.
    ''' </summary>
    Private _poDBWorkbook As String
    Private _poDataHeaderRow As Integer
    Private _poDataLastRow As Integer
    Private _poDataTxnDate As String
    Private _poDataTxnDateIdx As Integer
    Private _poDataTxnID As String
    Private _poDataTxnIDIdx As Integer
    Private _poDataVendor As String
    ''' <summary>
    ''' The PO data section ends with this pair and has fewer pairs than the order or return
    ''' sections. Nothing requires sections to have matching shapes.
    ''' </summary>
    Private _poDataVendorIdx As Integer

    'PO Line Items
    Private _poLineItemsHeaderRow As Integer
    ''' <summary>
    ''' This is independent of _poDataLastRow, as with the other line item sections.
    ''' </summary>
    Private _poLineItemsLastRow As Integer
    Private _poLineItemsTxnID As String
    Private _poLineItemsTxnIDIdx As Integer
    Private _poLineItemsTxnDate As String
    Private _poLineItemsTxnDateIdx As Integer
    Private _poLineItemsItemType As String
    Private _poLineItemsItemTypeIdx As Integer
    Private _poLineItemsSubtotal As String
    Private _poLineItemsSubtotalIdx As Integer
    Private _poLineItemsUnits As String
    Private _poLineItemsUnitsIdx As Integer
    Private _poLineItemsUnitsReceived As String
    Private _poLineItemsUnitsReceivedIdx As Integer
    Private _poLineItemsExciseAmount As String
    Private _poLineItemsExciseAmountIdx As Integer
    Private _poLineItemsUnitPrice As String
    Private _poLineItemsUnitPriceIdx As Integer
    Private _poLineItemsUnitExciseTax As String
    ''' <summary>
    ''' This is the final PO line item pair. It defaults to 0 like every other Idx field.
    ''' </summary>
    Private _poLineItemsUnitExciseTaxIdx As Integer

    'Taxes section
    Private _taxesBaseWorkbook As String
    ''' <summary>
    ''' The taxes section follows the same layout, with its own workbook names, header row and last
    ''' row.
    ''' </summary>
    Private _taxesDBWorkbook As String
    Private _taxesDescriptionHeaderRow As Integer
    Private _taxesDescriptionLastRow As Integer
    Private _taxesDescriptionName As String
    Private _taxesDescriptionNameIdx As Integer
    Private _taxesRateName As String
    Private _taxesRateNameIdx As Integer
    Private _taxesIncludedName As String
    ''' <summary>
    ''' This is the last field of the class. Every Integer field above, including this one, is 0 and
    ''' every String is Nothing until set.
    ''' </summary>
    Private _taxesIncludedNameIdx As Integer

#End Region

#Region "Properties"
    ''' <summary>
    ''' This property has no access modifier, so VB makes it Public, as it does for every property
    ''' in this class. The getter and setter touch only _fileNameFilter.
    ''' </summary>
    Property FileNameFilter As String
        Get
            Return _fileNameFilter
        End Get
        Set(ByVal value As String)
            _fileNameFilter = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored list reference itself, not a copy. A caller that mutates the
    ''' returned list changes what every other reader of ArchiveList sees.
    ''' </summary>
    Property ArchiveList As List(Of String)
        Get
            Return _archiveList
        End Get
        Set(ByVal value As List(Of String))
            _archiveList = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing is accepted and replaces any list held before, after which reads return
    ''' Nothing.
    ''' </summary>
    Property DirList As List(Of String)
        Get
            Return _dirList
        End Get
        Set(ByVal value As List(Of String))
            _dirList = value
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps the whole list reference. Code still holding the old list keeps writing to
    ''' it, and those entries do not appear through this property afterwards.
    ''' </summary>
    Property ValidationErrors As List(Of String)
        Get
            Return _validationErrors
        End Get
        Set(ByVal value As List(Of String))
            _validationErrors = value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored as given, including any time-of-day part, with no truncation or
    ''' conversion.
    ''' </summary>
    Property LastProcessDate As Date
        Get
            Return _lastProcessDate
        End Get
        Set(ByVal value As Date)
            _lastProcessDate = value
        End Set
    End Property

    'Orders Data
    Property OrdersBaseWorkbook As String
        Get
            Return _ordersBaseWorkbook
        End Get
        Set(ByVal value As String)
            ' There is no trimming or path handling; the string comes back exactly as it was
            ' assigned.
            _ordersBaseWorkbook = value
        End Set
    End Property

    Property OrdersDBWorkbook As String
        Get
            Return _ordersDBWorkbook
        End Get
        Set(ByVal value As String)
            _ordersDBWorkbook = value
        End Set
    End Property

    ''' <summary>
    ''' This accepts any Integer, including 0 or negatives. Any range check has to happen in the
    ''' code that uses the row number.
    ''' </summary>
    Property OrdersDataHeaderRow As Integer
        Get
            Return _ordersDataHeaderRow
        End Get
        Set(ByVal value As Integer)
            _ordersDataHeaderRow = value
        End Set
    End Property

    Property OrdersDataLastRow As Integer
        Get
            Return _ordersDataLastRow
        End Get
        Set(ByVal value As Integer)
            ' Setting this has no effect on OrdersDataHeaderRow or on any Idx property.
            _ordersDataLastRow = value
        End Set
    End Property

    Property OrdersDataTxnDate As String
        Get
            Return _ordersDataTxnDate
        End Get
        Set(ByVal value As String)
            ' Changing this name does not update OrdersDataTxnDateIdx; both must be assigned for
            ' the pair to agree.
            _ordersDataTxnDate = value
        End Set
    End Property

    Property OrdersDataTxnDateIdx As Integer
        Get
            Return _ordersDataTxnDateIdx
        End Get
        Set(ByVal value As Integer)
            ' The stored index is returned unchanged. For example, assigning 5 makes later reads
            ' return 5 until the property is assigned again.
            _ordersDataTxnDateIdx = value
        End Set
    End Property

    Property OrdersDataStatus As String
        Get
            Return _ordersDataStatus
        End Get
        Set(ByVal value As String)
            _ordersDataStatus = value
        End Set
    End Property

    Property OrdersDataStatusIdx As Integer
        Get
            Return _ordersDataStatusIdx
        End Get
        Set(ByVal value As Integer)
            ' This is a plain field write with no notification, so other code holding values read
            ' earlier does not see the change.
            _ordersDataStatusIdx = value
        End Set
    End Property

    Property OrdersDataSubtotal As String
        Get
            Return _ordersDataSubtotal
        End Get
        Set(ByVal value As String)
            _ordersDataSubtotal = value
        End Set
    End Property

    Property OrdersDataSubtotalIdx As Integer
        Get
            Return _ordersDataSubtotalIdx
        End Get
        Set(ByVal value As Integer)
            ' As with every Idx setter, repeated assignments keep only the last value.
            _ordersDataSubtotalIdx = value
        End Set
    End Property

    Property OrdersDataCredits As String
        Get
            Return _ordersDataCredits
        End Get
        Set(ByVal value As String)
            _ordersDataCredits = value
        End Set
    End Property

    Property OrdersDataCreditsIdx As Integer
        Get
            Return _ordersDataCreditsIdx
        End Get
        Set(ByVal value As Integer)
            ' Nothing is checked against OrdersDataCredits or any other index. Two Idx properties
            ' may hold the same number without error.
            _ordersDataCreditsIdx = value
        End Set
    End Property

    Property OrdersDataAdjustments As String
        Get
            Return _ordersDataAdjustments
        End Get
        Set(ByVal value As String)
            _ordersDataAdjustments = value
        End Set
    End Property

    Property OrdersDataAdjustmentsIdx As Integer
        Get
            Return _ordersDataAdjustmentsIdx
        End Get
        Set(ByVal value As Integer)
            _ordersDataAdjustmentsIdx = value
        End Set
    End Property

    Property OrdersDataOrderDiscounts As String
        Get
            Return _ordersDataOrderDiscounts
        End Get
        Set(ByVal value As String)
            _ordersDataOrderDiscounts = value
        End Set
    End Property

    Property OrdersDataOrderDiscountsIdx As Integer
        Get
            Return _ordersDataOrderDiscountsIdx
        End Get
        Set(ByVal value As Integer)
            ' This index is independent of OrdersDataLineDiscountsIdx and of
            ' OrdersLineItemsLineDiscountIdx, although their names are similar.
            _ordersDataOrderDiscountsIdx = value
        End Set
    End Property

    Property OrdersDataLineDiscounts As String
        Get
            Return _ordersDataLineDiscounts
        End Get
        Set(ByVal value As String)
            _ordersDataLineDiscounts = value
        End Set
    End Property

    Property OrdersDataLineDiscountsIdx As Integer
        Get
            Return _ordersDataLineDiscountsIdx
        End Get
        Set(ByVal value As Integer)
            ' This stores only the order-level value; the line item section has its own separate
            ' field for its discount index.
            _ordersDataLineDiscountsIdx = value
        End Set
    End Property

    Property OrdersDataLoyalty As String
        Get
            Return _ordersDataLoyalty
        End Get
        Set(ByVal value As String)
            _ordersDataLoyalty = value
        End Set
    End Property

    Property OrdersDataLoyaltyIdx As Integer
        Get
            Return _ordersDataLoyaltyIdx
        End Get
        Set(ByVal value As Integer)
            _ordersDataLoyaltyIdx = value
        End Set
    End Property

    Property OrdersDataFees As String
        Get
            Return _ordersDataFees
        End Get
        Set(ByVal value As String)
            _ordersDataFees = value
        End Set
    End Property

    Property OrdersDataFeesIdx As Integer
        Get
            Return _ordersDataFeesIdx
        End Get
        Set(ByVal value As Integer)
            ' This is a pass-through setter; the class computes no totals from the stored indexes.
            _ordersDataFeesIdx = value
        End Set
    End Property

    Property OrdersDataTotalTax As String
        Get
            Return _ordersDataTotalTax
        End Get
        Set(ByVal value As String)
            _ordersDataTotalTax = value
        End Set
    End Property

    Property OrdersDataTotalTaxIdx As Integer
        Get
            Return _ordersDataTotalTaxIdx
        End Get
        Set(ByVal value As Integer)
            _ordersDataTotalTaxIdx = value
        End Set
    End Property

    Property OrdersDataGrandTotal As String
        Get
            Return _ordersDataGrandTotal
        End Get
        Set(ByVal value As String)
            _ordersDataGrandTotal = value
        End Set
    End Property

    Property OrdersDataGrandTotalIdx As Integer
        Get
            Return _ordersDataGrandTotalIdx
        End Get
        Set(ByVal value As Integer)
            ' Nothing relates this index to OrdersDataTotalTaxIdx or OrdersDataSubtotalIdx; each
            ' is assigned separately.
            _ordersDataGrandTotalIdx = value
        End Set
    End Property

    Property OrdersDataPaymentType As String
        Get
            Return _ordersDataPaymentType
        End Get
        Set(ByVal value As String)
            _ordersDataPaymentType = value
        End Set
    End Property

    Property OrdersDataPaymentTypeIdx As Integer
        Get
            Return _ordersDataPaymentTypeIdx
        End Get
        Set(ByVal value As Integer)
            _ordersDataPaymentTypeIdx = value
        End Set
    End Property

    Property OrdersDataOrderCOGS As String
        Get
            Return _ordersDataOrderCOGS
        End Get
        Set(ByVal value As String)
            _ordersDataOrderCOGS = value
        End Set
    End Property

    Property OrdersDataOrderCOGSIdx As Integer
        Get
            Return _ordersDataOrderCOGSIdx
        End Get
        Set(ByVal value As Integer)
            ' This is the last order data setter, and it writes only _ordersDataOrderCOGSIdx.
            _ordersDataOrderCOGSIdx = value
        End Set
    End Property

    'Orders Line Items
    Property OrdersLineItemsHeaderRow As Integer
        Get
            Return _ordersLineItemsHeaderRow
        End Get
        Set(ByVal value As Integer)
            ' This row is separate from OrdersDataHeaderRow. Assigning one leaves the other at
            ' whatever it held, 0 by default.
            _ordersLineItemsHeaderRow = value
        End Set
    End Property

    Property OrdersLineItemsLastRow As Integer
        Get
            Return _ordersLineItemsLastRow
        End Get
        Set(ByVal value As Integer)
            _ordersLineItemsLastRow = value
        End Set
    End Property

    Property OrdersLineItemsOrderID As String
        Get
            Return _ordersLineItemsOrderID
        End Get
        Set(ByVal value As String)
            _ordersLineItemsOrderID = value
        End Set
    End Property

    Property OrdersLineItemsOrderIDIdx As Integer
        Get
            Return _ordersLineItemsOrderIDIdx
        End Get
        Set(ByVal value As Integer)
            ' This index is unrelated to any returns or PO index; the same number may appear in
            ' several sections.
            _ordersLineItemsOrderIDIdx = value
        End Set
    End Property

    Property OrdersLineItemsTxnDate As String
        Get
            Return _ordersLineItemsTxnDate
        End Get
        Set(ByVal value As String)
            _ordersLineItemsTxnDate = value
        End Set
    End Property

    Property OrdersLineItemsTxnDateIdx As Integer
        Get
            Return _ordersLineItemsTxnDateIdx
        End Get
        Set(ByVal value As Integer)
            _ordersLineItemsTxnDateIdx = value
        End Set
    End Property

    Property OrdersLineItemsStatus As String
        Get
            Return _ordersLineItemsStatus
        End Get
        Set(ByVal value As String)
            _ordersLineItemsStatus = value
        End Set
    End Property

    Property OrdersLineItemsStatusIdx As Integer
        Get
            Return _ordersLineItemsStatusIdx
        End Get
        Set(ByVal value As Integer)
            ' The order line item status index is stored independently of OrdersDataStatusIdx.
            _ordersLineItemsStatusIdx = value
        End Set
    End Property

    Property OrdersLineItemsProductType As String
        Get
            Return _ordersLineItemsProductType
        End Get
        Set(ByVal value As String)
            _ordersLineItemsProductType = value
        End Set
    End Property

    Property OrdersLineItemsProductTypeIdx As Integer
        Get
            Return _ordersLineItemsProductTypeIdx
        End Get
        Set(ByVal value As Integer)
            _ordersLineItemsProductTypeIdx = value
        End Set
    End Property

    Property OrdersLineItemsLineSales As String
        Get
            Return _ordersLineItemsLineSales
        End Get
        Set(ByVal value As String)
            _ordersLineItemsLineSales = value
        End Set
    End Property

    Property OrdersLineItemsLineSalesIdx As Integer
        Get
            Return _ordersLineItemsLineSalesIdx
        End Get
        Set(ByVal value As Integer)
            ' This is a pass-through setter with no range check; a value of -1 is stored and
            ' returned as -1.
            _ordersLineItemsLineSalesIdx = value
        End Set
    End Property

    Property OrdersLineItemsLineDiscount As String
        Get
            Return _ordersLineItemsLineDiscount
        End Get
        Set(ByVal value As String)
            _ordersLineItemsLineDiscount = value
        End Set
    End Property

    Property OrdersLineItemsLineDiscountIdx As Integer
        Get
            Return _ordersLineItemsLineDiscountIdx
        End Get
        Set(ByVal value As Integer)
            _ordersLineItemsLineDiscountIdx = value
        End Set
    End Property

    Property OrdersLineItemsLineCOGS As String
        Get
            Return _ordersLineItemsLineCOGS
        End Get
        Set(ByVal value As String)
            _ordersLineItemsLineCOGS = value
        End Set
    End Property

    Property OrdersLineItemsLineCOGSIdx As Integer
        Get
            Return _ordersLineItemsLineCOGSIdx
        End Get
        Set(ByVal value As Integer)
            ' This is the last order line item property, following the same plain get/set pattern.
            _ordersLineItemsLineCOGSIdx = value
        End Set
    End Property

    'Returns Data
    Property ReturnsBaseWorkbook As String
        Get
            Return _returnsBaseWorkbook
        End Get
        Set(ByVal value As String)
            ' The returns base workbook name is returned unchanged and may be Nothing on a new
            ' instance.
            _returnsBaseWorkbook = value
        End Set
    End Property

    Property ReturnsDBWorkbook As String
        Get
            Return _returnsDBWorkbook
        End Get
        Set(ByVal value As String)
            _returnsDBWorkbook = value
        End Set
    End Property

    Property ReturnsReturnsHeaderRow As Integer
        Get
            Return _returnsReturnsHeaderRow
        End Get
        Set(ByVal value As Integer)
            ' The returns header row defaults to 0, like every row field in the class.
            _returnsReturnsHeaderRow = value
        End Set
    End Property

    Property ReturnsReturnsLastRow As Integer
        Get
            Return _returnsReturnsLastRow
        End Get
        Set(ByVal value As Integer)
            _returnsReturnsLastRow = value
        End Set
    End Property

    Property ReturnsReturnsReturnID As String
        Get
            Return _returnsReturnsReturnID
        End Get
        Set(ByVal value As String)
            _returnsReturnsReturnID = value
        End Set
    End Property

    Property ReturnsReturnsReturnIDIdx As Integer
        Get
            Return _returnsReturnsReturnIDIdx
        End Get
        Set(ByVal value As Integer)
            ' This index is not cross-checked against ReturnsLineItemsReturnIDIdx; the two
            ' sections keep separate values.
            _returnsReturnsReturnIDIdx = value
        End Set
    End Property

    Property ReturnsReturnsTxnDate As String
        Get
            Return _returnsReturnsTxnDate
        End Get
        Set(ByVal value As String)
            _returnsReturnsTxnDate = value
        End Set
    End Property

    Property ReturnsReturnsTxnDateIdx As Integer
        Get
            Return _returnsReturnsTxnDateIdx
        End Get
        Set(ByVal value As Integer)
            _returnsReturnsTxnDateIdx = value
        End Set
    End Property

    Property ReturnsReturnsSubtotal As String
        Get
            Return _returnsReturnsSubtotal
        End Get
        Set(ByVal value As String)
            _returnsReturnsSubtotal = value
        End Set
    End Property

    Property ReturnsReturnsSubtotalIdx As Integer
        Get
            Return _returnsReturnsSubtotalIdx
        End Get
        Set(ByVal value As Integer)
            ' The setter only stores the value. No arithmetic involving the other returns indexes
            ' happens here.
            _returnsReturnsSubtotalIdx = value
        End Set
    End Property

    Property ReturnsReturnsCredits As String
        Get
            Return _returnsReturnsCredits
        End Get
        Set(ByVal value As String)
            _returnsReturnsCredits = value
        End Set
    End Property

    Property ReturnsReturnsCreditsIdx As Integer
        Get
            Return _returnsReturnsCreditsIdx
        End Get
        Set(ByVal value As Integer)
            _returnsReturnsCreditsIdx = value
        End Set
    End Property

    Property ReturnsReturnsAdjustments As String
        Get
            Return _returnsReturnsAdjustments
        End Get
        Set(ByVal value As String)
            _returnsReturnsAdjustments = value
        End Set
    End Property

    Property ReturnsReturnsAdjustmentsIdx As Integer
        Get
            Return _returnsReturnsAdjustmentsIdx
        End Get
        Set(ByVal value As Integer)
            _returnsReturnsAdjustmentsIdx = value
        End Set
    End Property

    Property ReturnsReturnsDiscounts As String
        Get
            Return _returnsReturnsDiscounts
        End Get
        Set(ByVal value As String)
            _returnsReturnsDiscounts = value
        End Set
    End Property

    Property ReturnsReturnsDiscountsIdx As Integer
        Get
            Return _returnsReturnsDiscountsIdx
        End Get
        Set(ByVal value As Integer)
            ' This is a single discounts pair for returns, unlike the separate order and line
            ' discount pairs in the orders section.
            _returnsReturnsDiscountsIdx = value
        End Set
    End Property

    Property ReturnsReturnsLoyalty As String
        Get
            Return _returnsReturnsLoyalty
        End Get
        Set(ByVal value As String)
            _returnsReturnsLoyalty = value
        End Set
    End Property

    Property ReturnsReturnsLoyaltyIdx As Integer
        Get
            Return _returnsReturnsLoyaltyIdx
        End Get
        Set(ByVal value As Integer)
            _returnsReturnsLoyaltyIdx = value
        End Set
    End Property

    Property ReturnsReturnsFinalTotal As String
        Get
            Return _returnsReturnsFinalTotal
        End Get
        Set(ByVal value As String)
            _returnsReturnsFinalTotal = value
        End Set
    End Property

    Property ReturnsReturnsFinalTotalIdx As Integer
        Get
            Return _returnsReturnsFinalTotalIdx
        End Get
        Set(ByVal value As Integer)
            ' Assigning this does not change ReturnsReturnsFinalTotal; the name and index stay as
            ' each was last set.
            _returnsReturnsFinalTotalIdx = value
        End Set
    End Property

    Property ReturnsReturnsPaymentType As String
        Get
            Return _returnsReturnsPaymentType
        End Get
        Set(ByVal value As String)
            _returnsReturnsPaymentType = value
        End Set
    End Property

    Property ReturnsReturnsPaymentTypeIdx As Integer
        Get
            Return _returnsReturnsPaymentTypeIdx
        End Get
        Set(ByVal value As Integer)
            _returnsReturnsPaymentTypeIdx = value
        End Set
    End Property

    Property ReturnsReturnsRefundType As String
        Get
            Return _returnsReturnsRefundType
        End Get
        Set(ByVal value As String)
            _returnsReturnsRefundType = value
        End Set
    End Property

    Property ReturnsReturnsRefundTypeIdx As Integer
        Get
            Return _returnsReturnsRefundTypeIdx
        End Get
        Set(ByVal value As Integer)
            ' This stores a plain Integer with no link to ReturnsReturnsPaymentTypeIdx.
            _returnsReturnsRefundTypeIdx = value
        End Set
    End Property

    Property ReturnsReturnsOrderCOGS As String
        Get
            Return _returnsReturnsOrderCOGS
        End Get
        Set(ByVal value As String)
            _returnsReturnsOrderCOGS = value
        End Set
    End Property

    Property ReturnsReturnsOrderCOGSIdx As Integer
        Get
            Return _returnsReturnsOrderCOGSIdx
        End Get
        Set(ByVal value As Integer)
            ' This is the last returns data setter and writes only _returnsReturnsOrderCOGSIdx.
            _returnsReturnsOrderCOGSIdx = value
        End Set
    End Property

    'Returns Line Items
    Property ReturnsLineItemsHeaderRow As Integer
        Get
            Return _returnsLineItemsHeaderRow
        End Get
        Set(ByVal value As Integer)
            ' This is independent of ReturnsReturnsHeaderRow, and both default to 0.
            _returnsLineItemsHeaderRow = value
        End Set
    End Property

    Property ReturnsLineItemsLastRow As Integer
        Get
            Return _returnsLineItemsLastRow
        End Get
        Set(ByVal value As Integer)
            _returnsLineItemsLastRow = value
        End Set
    End Property

    Property ReturnsLineItemsReturnID As String
        Get
            Return _returnsLineItemsReturnID
        End Get
        Set(ByVal value As String)
            _returnsLineItemsReturnID = value
        End Set
    End Property

    Property ReturnsLineItemsReturnIDIdx As Integer
        Get
            Return _returnsLineItemsReturnIDIdx
        End Get
        Set(ByVal value As Integer)
            ' This index may equal any other in the class; the class does not look for duplicates.
            _returnsLineItemsReturnIDIdx = value
        End Set
    End Property

    Property ReturnsLineItemsTxnDate As String
        Get
            Return _returnsLineItemsTxnDate
        End Get
        Set(ByVal value As String)
            _returnsLineItemsTxnDate = value
        End Set
    End Property

    Property ReturnsLineItemsTxnDateIdx As Integer
        Get
            Return _returnsLineItemsTxnDateIdx
        End Get
        Set(ByVal value As Integer)
            _returnsLineItemsTxnDateIdx = value
        End Set
    End Property

    Property ReturnsLineItemsProductType As String
        Get
            Return _returnsLineItemsProductType
        End Get
        Set(ByVal value As String)
            _returnsLineItemsProductType = value
        End Set
    End Property

    Property ReturnsLineItemsProductTypeIdx As Integer
        Get
            Return _returnsLineItemsProductTypeIdx
        End Get
        Set(ByVal value As Integer)
            _returnsLineItemsProductTypeIdx = value
        End Set
    End Property

    Property ReturnsLineItemsReturnType As String
        Get
            Return _returnsLineItemsReturnType
        End Get
        Set(ByVal value As String)
            _returnsLineItemsReturnType = value
        End Set
    End Property

    Property ReturnsLineItemsReturnTypeIdx As Integer
        Get
            Return _returnsLineItemsReturnTypeIdx
        End Get
        Set(ByVal value As Integer)
            ' This is stored as given; the class does not compare it with
            ' ReturnsReturnsRefundTypeIdx.
            _returnsLineItemsReturnTypeIdx = value
        End Set
    End Property

    Property ReturnsLineItemsLineQuantity As String
        Get
            Return _returnsLineItemsLineQuantity
        End Get
        Set(ByVal value As String)
            _returnsLineItemsLineQuantity = value
        End Set
    End Property

    Property ReturnsLineItemsLineQuantityIdx As Integer
        Get
            Return _returnsLineItemsLineQuantityIdx
        End Get
        Set(ByVal value As Integer)
            ' This is a pass-through setter. Assigning 0 cannot be told apart from never assigning
            ' it.
            _returnsLineItemsLineQuantityIdx = value
        End Set
    End Property

    Property ReturnsLineItemsUnitPrice As String
        Get
            Return _returnsLineItemsUnitPrice
        End Get
        Set(ByVal value As String)
            _returnsLineItemsUnitPrice = value
        End Set
    End Property

    Property ReturnsLineItemsUnitPriceIdx As Integer
        Get
            Return _returnsLineItemsUnitPriceIdx
        End Get
        Set(ByVal value As Integer)
            _returnsLineItemsUnitPriceIdx = value
        End Set
    End Property

    Property ReturnsLineItemsLineCOGS As String
        Get
            Return _returnsLineItemsLineCOGS
        End Get
        Set(ByVal value As String)
            _returnsLineItemsLineCOGS = value
        End Set
    End Property

    Property ReturnsLineItemsLineCOGSIdx As Integer
        Get
            Return _returnsLineItemsLineCOGSIdx
        End Get
        Set(ByVal value As Integer)
            ' This is the last returns line item property.
            _returnsLineItemsLineCOGSIdx = value
        End Set
    End Property

    'PO Data
    Property PoBaseWorkbook As String
        Get
            Return _poBaseWorkbook
        End Get
        Set(ByVal value As String)
            ' The PO base workbook name is kept apart from PoDBWorkbook; nothing requires them to
            ' differ or match.
            _poBaseWorkbook = value
        End Set
    End Property

    Property PoDBWorkbook As String
        Get
            Return _poDBWorkbook
        End Get
        Set(ByVal value As String)
            _poDBWorkbook = value
        End Set
    End Property

    Property PoDataHeaderRow As Integer
        Get
            Return _poDataHeaderRow
        End Get
        Set(ByVal value As Integer)
            ' The PO header row is a plain Integer with a default of 0.
            _poDataHeaderRow = value
        End Set
    End Property

    Property PoDataLastRow As Integer
        Get
            Return _poDataLastRow
        End Get
        Set(ByVal value As Integer)
            _poDataLastRow = value
        End Set
    End Property

    Property PoDataTxnDate As String
        Get
            Return _poDataTxnDate
        End Get
        Set(ByVal value As String)
            _poDataTxnDate = value
        End Set
    End Property

    Property PoDataTxnDateIdx As Integer
        Get
            Return _poDataTxnDateIdx
        End Get
        Set(ByVal value As Integer)
            _poDataTxnDateIdx = value
        End Set
    End Property

    Property PoDataTxnID As String
        Get
            Return _poDataTxnID
        End Get
        Set(ByVal value As String)
            _poDataTxnID = value
        End Set
    End Property

    Property PoDataTxnIDIdx As Integer
        Get
            Return _poDataTxnIDIdx
        End Get
        Set(ByVal value As Integer)
            ' The transaction ID index for PO data is separate from PoLineItemsTxnIDIdx.
            _poDataTxnIDIdx = value
        End Set
    End Property

    Property PoDataVendor As String
        Get
            Return _poDataVendor
        End Get
        Set(ByVal value As String)
            _poDataVendor = value
        End Set
    End Property

    Property PoDataVendorIdx As Integer
        Get
            Return _poDataVendorIdx
        End Get
        Set(ByVal value As Integer)
            ' This is the last PO data setter.
            _poDataVendorIdx = value
        End Set
    End Property

    'PO Line Items
    Property PoLineItemsHeaderRow As Integer
        Get
            Return _poLineItemsHeaderRow
        End Get
        Set(ByVal value As Integer)
            ' This row value is independent of PoDataHeaderRow.
            _poLineItemsHeaderRow = value
        End Set
    End Property

    Property PoLineItemsLastRow As Integer
        Get
            Return _poLineItemsLastRow
        End Get
        Set(ByVal value As Integer)
            _poLineItemsLastRow = value
        End Set
    End Property

    Property PoLineItemsTxnID As String
        Get
            Return _poLineItemsTxnID
        End Get
        Set(ByVal value As String)
            _poLineItemsTxnID = value
        End Set
    End Property

    Property PoLineItemsTxnIDIdx As Integer
        Get
            Return _poLineItemsTxnIDIdx
        End Get
        Set(ByVal value As Integer)
            _poLineItemsTxnIDIdx = value
        End Set
    End Property

    Property PoLineItemsTxnDate As String
        Get
            Return _poLineItemsTxnDate
        End Get
        Set(ByVal value As String)
            _poLineItemsTxnDate = value
        End Set
    End Property

    Property PoLineItemsTxnDateIdx As Integer
        Get
            Return _poLineItemsTxnDateIdx
        End Get
        Set(ByVal value As Integer)
            ' This is stored independently of PoDataTxnDateIdx, even though both names share the
            ' TxnDate stem.
            _poLineItemsTxnDateIdx = value
        End Set
    End Property

    Property PoLineItemsItemType As String
        Get
            Return _poLineItemsItemType
        End Get
        Set(ByVal value As String)
            _poLineItemsItemType = value
        End Set
    End Property

    Property PoLineItemsItemTypeIdx As Integer
        Get
            Return _poLineItemsItemTypeIdx
        End Get
        Set(ByVal value As Integer)
            _poLineItemsItemTypeIdx = value
        End Set
    End Property

    Property PoLineItemsSubtotal As String
        Get
            Return _poLineItemsSubtotal
        End Get
        Set(ByVal value As String)
            _poLineItemsSubtotal = value
        End Set
    End Property

    Property PoLineItemsSubtotalIdx As Integer
        Get
            Return _poLineItemsSubtotalIdx
        End Get
        Set(ByVal value As Integer)
            _poLineItemsSubtotalIdx = value
        End Set
    End Property

    Property PoLineItemsUnits As String
        Get
            Return _poLineItemsUnits
        End Get
        Set(ByVal value As String)
            _poLineItemsUnits = value
        End Set
    End Property

    Property PoLineItemsUnitsIdx As Integer
        Get
            Return _poLineItemsUnitsIdx
        End Get
        Set(ByVal value As Integer)
            ' Nothing here checks this index against PoLineItemsUnitsReceivedIdx; the two may hold
            ' any values.
            _poLineItemsUnitsIdx = value
        End Set
    End Property

    Property PoLineItemsUnitsReceived As String
        Get
            Return _poLineItemsUnitsReceived
        End Get
        Set(ByVal value As String)
            _poLineItemsUnitsReceived = value
        End Set
    End Property

    Property PoLineItemsUnitsReceivedIdx As Integer
        Get
            Return _poLineItemsUnitsReceivedIdx
        End Get
        Set(ByVal value As Integer)
            _poLineItemsUnitsReceivedIdx = value
        End Set
    End Property

    Property PoLineItemsExciseAmount As String
        Get
            Return _poLineItemsExciseAmount
        End Get
        Set(ByVal value As String)
            _poLineItemsExciseAmount = value
        End Set
    End Property

    Property PoLineItemsExciseAmountIdx As Integer
        Get
            Return _poLineItemsExciseAmountIdx
        End Get
        Set(ByVal value As Integer)
            ' This is a pass-through setter; no amount is calculated from it here.
            _poLineItemsExciseAmountIdx = value
        End Set
    End Property

    Property PoLineItemsUnitPrice As String
        Get
            Return _poLineItemsUnitPrice
        End Get
        Set(ByVal value As String)
            _poLineItemsUnitPrice = value
        End Set
    End Property

    Property PoLineItemsUnitPriceIdx As Integer
        Get
            Return _poLineItemsUnitPriceIdx
        End Get
        Set(ByVal value As Integer)
            ' This stores only the index; PoLineItemsUnitPrice keeps its own value.
            _poLineItemsUnitPriceIdx = value
        End Set
    End Property

    Property PoLineItemsUnitExciseTax As String
        Get
            Return _poLineItemsUnitExciseTax
        End Get
        Set(ByVal value As String)
            _poLineItemsUnitExciseTax = value
        End Set
    End Property

    Property PoLineItemsUnitExciseTaxIdx As Integer
        Get
            Return _poLineItemsUnitExciseTaxIdx
        End Get
        Set(ByVal value As Integer)
            ' This is the last PO line item setter.
            _poLineItemsUnitExciseTaxIdx = value
        End Set
    End Property

    'Taxes section
    Property TaxesBaseWorkbook As String
        Get
            Return _taxesBaseWorkbook
        End Get
        Set(ByVal value As String)
            ' The taxes base workbook name is stored without checks and returns Nothing until set.
            _taxesBaseWorkbook = value
        End Set
    End Property

    Property TaxesDBWorkbook As String
        Get
            Return _taxesDBWorkbook
        End Get
        Set(ByVal value As String)
            _taxesDBWorkbook = value
        End Set
    End Property

    Property TaxesDescriptionHeaderRow As Integer
        Get
            Return _taxesDescriptionHeaderRow
        End Get
        Set(ByVal value As Integer)
            ' The taxes header row defaults to 0 and is not compared with TaxesDescriptionLastRow.
            _taxesDescriptionHeaderRow = value
        End Set
    End Property

    Property TaxesDescriptionLastRow As Integer
        Get
            Return _taxesDescriptionLastRow
        End Get
        Set(ByVal value As Integer)
            _taxesDescriptionLastRow = value
        End Set
    End Property

    Property TaxesDescriptionName As String
        Get
            Return _taxesDescriptionName
        End Get
        Set(ByVal value As String)
            _taxesDescriptionName = value
        End Set
    End Property

    Property TaxesDescriptionNameIdx As Integer
        Get
            Return _taxesDescriptionNameIdx
        End Get
        Set(ByVal value As Integer)
            ' This index is independent of TaxesRateNameIdx and TaxesIncludedNameIdx.
            _taxesDescriptionNameIdx = value
        End Set
    End Property

    Property TaxesRateName As String
        Get
            Return _taxesRateName
        End Get
        Set(ByVal value As String)
            _taxesRateName = value
        End Set
    End Property

    Property TaxesRateNameIdx As Integer
        Get
            Return _taxesRateNameIdx
        End Get
        Set(ByVal value As Integer)
            ' This is a pass-through setter like the rest of the taxes section.
            _taxesRateNameIdx = value
        End Set
    End Property

    Property TaxesIncludedName As String
        Get
            Return _taxesIncludedName
        End Get
        Set(ByVal value As String)
            _taxesIncludedName = value
        End Set
    End Property

    Property TaxesIncludedNameIdx As Integer
        Get
            Return _taxesIncludedNameIdx
        End Get
        Set(ByVal value As Integer)
            ' This is the final setter of the class. Like every setter here, it does one field
            ' write and nothing else.
            _taxesIncludedNameIdx = value
        End Set
    End Property
#End Region

End Class
