Imports BlazeAPIHelper.BlazeAPI
Imports BlazeAPIHelper.BlazeAPI.APIPurchaseOrder
Imports QBSDKHelperV2.QBSDKHelper

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Bills"

    ''' <summary>
    ''' Writes the location's completed Blaze purchase orders into its QuickBooks file, a day at a
    ''' time by the date BillDate picks: a bill each, and a vendor credit for each that returns goods
    ''' to the vendor. Each day done moves BillLastProcessed (credits: BillCreditLastProcessed) and is
    ''' saved; a QuickBooks error stops the location.
    ''' </summary>
    Friend Sub ProcessBills(be As BlazeEntity)
        ' When StartEntity returns False, nothing is written for this location.
        If Not StartEntity(be, "Bills") Then Exit Sub

        ' "Delivery Date" maps to delivered and "Completed Date" to completed. Any other BillDate,
        ' Nothing included, uses the created date. The same dateType drives both the Blaze query
        ' and BillDateOf.
        Dim dateType As String = "created"
        If be.BillDate = "Delivery Date" Then dateType = "delivered"
        If be.BillDate = "Completed Date" Then dateType = "completed"
        ' This dictionary of product types is passed to every BillLines call in both passes, so it
        ' is filled across all purchase orders of the run.
        Dim productTypes As New Dictionary(Of String, String)

        ' Two passes run: False writes bills and True writes vendor credits. Each pass starts from
        ' its own last-processed date, so one can lag behind the other.
        For Each credits As Boolean In {False, True}
            Dim days As List(Of Date) = ProcessingDays(If(credits, be.BillCreditLastProcessed, be.BillLastProcessed), dtBills)
            If days.Count = 0 Then Continue For
            ' One Blaze request covers the whole span from the first to the last day. The results
            ' are then narrowed to completed orders whose returnToVendor matches this pass.
            Dim orders As List(Of PurchaseOrder) = GetPurchaseOrders("YOUR_BLAZE_API_KEY", be.ShopKey, days.First, days.Last, dateType).values.
                Where(Function(po) po.status = "Completed" AndAlso po.returnToVendor = credits).ToList()
            SetupProgressBar(pbTrxBatch, 0, days.Count)
            For Each day As Date In days
                lbltrxBatch.Text = day.ToShortDateString
                lbltrxBatch.Refresh()
                ' Orders are split per day by the date that dateType picks.
                Dim ofDay = orders.Where(Function(po) BillDateOf(po, dateType) = day).ToList()
                CommonMethod.LogEntry(logFile, If(credits, "Vendor credits ", "Bills ") & be.EntityName & " " & day.ToShortDateString & ": " & ofDay.Count & " purchase orders")
                SetupProgressBar(pbTrxID, 0, ofDay.Count)
                For Each po As PurchaseOrder In ofDay
                    lbltrxID.Text = po.poNumber
                    lbltrxID.Refresh()
                    If appSettings.TrxLogging Then CommonMethod.LogEntry(logFile, "Purchase order " & po.poNumber & " vendor " & po.vendorId & " invoice " & po.vendorInvoiceNumber)
                    ' Bills and vendor credits share this one variable and are filled the same
                    ' way.
                    Dim bill As Bill = If(credits, New VendorCredit, New Bill)
                    bill.VendorListID = QBVendorID(be, po.vendorId)
                    ' Leaving here skips saving the day. Orders already written earlier that day
                    ' stay in QuickBooks, and the day's marker is not moved.
                    If bill.VendorListID Is Nothing Then
                        ReportQBError("the vendor of purchase order " & po.poNumber)
                        Exit Sub
                    End If
                    bill.APAccountListID = be.QBBillAPAccountID
                    bill.TxnDate = day
                    ' The vendor invoice number is used unless AlwaysUsePONo is True or the
                    ' invoice number is empty. For example, PO "1042" with invoice "INV-7" gives
                    ' "INV-7", or "1042" when AlwaysUsePONo is set. A Nothing AlwaysUsePONo counts
                    ' as False.
                    bill.RefNumber = If(be.AlwaysUsePONo.GetValueOrDefault OrElse String.IsNullOrEmpty(po.vendorInvoiceNumber), po.poNumber, po.vendorInvoiceNumber)
                    ' DeleteTransactions finds this program's transactions by the "Blaze " at the
                    ' start of this memo.
                    bill.Memo = "Blaze PO " & po.poNumber
                    bill.Lines = BillLines(be, po, productTypes)
                    ' Add returns Nothing when QuickBooks refuses the transaction.
                    If bill.Add(qbconn, qbResponse) Is Nothing Then
                        ReportQBError(If(credits, "the vendor credit", "the bill") & " of purchase order " & po.poNumber)
                        Exit Sub
                    End If
                    CommonMethod.LogEntry(logFile, If(credits, "Vendor credit ", "Bill ") & bill.RefNumber & " for purchase order " & po.poNumber & " written")
                    IncrementProgressBar(pbTrxID)
                Next
                ' A single-date run neither moves the marker nor saves, so rerunning a past day
                ' never rewinds progress.
                If Not cbSingleDate.Checked Then
                    If credits Then be.BillCreditLastProcessed = day Else be.BillLastProcessed = day
                    ' Settings are saved after every day, so a later stop keeps the days already
                    ' done.
                    appSettings.Save(strXMLAppSettingsFullFileName)
                End If
                IncrementProgressBar(pbTrxBatch)
            Next
        Next
        CommonMethod.LogEntry(logFile, "Bills " & be.EntityName & " done")
    End Sub

    Private Shared Function BillDateOf(po As PurchaseOrder, dateType As String) As Date
        ' .Date drops the time of day so the result matches the processing days. A purchase order
        ' with no value in the chosen date throws at .Value.
        Return If(dateType = "delivered", po.deliveredDate, If(dateType = "completed", po.completedDate, po.createdDate)).Value.Date
    End Function

    ''' <summary>
    ''' The QuickBooks vendor named after the Blaze vendor (as AdjustVendorName shortens it), added
    ''' when QuickBooks has none; Nothing when QuickBooks refuses it.
    ''' </summary>
    Private Function QBVendorID(be As BlazeEntity, blazeVendorID As String) As String
        ' The Blaze vendor is fetched for each purchase order, and its name is shortened before
        ' the QuickBooks lookup.
        Dim vendorName As String = AdjustVendorName(APIVendor.GetVendor("YOUR_BLAZE_API_KEY", be.ShopKey, blazeVendorID).name)
        ' Including inactive vendors makes an inactive QuickBooks vendor get reused instead of
        ' added again.
        Dim query As New VendorQuery With {.ActiveStatus = ActiveStatus.All}
        query.FullNameList.Add(vendorName)
        Dim found = query.Query(qbconn, qbResponse)
        If found.Count > 0 Then Return found(0).ListID
        CommonMethod.LogEntry(logFile, "Adding vendor " & vendorName)
        ' The result of Add is the new vendor's ID, or Nothing when QuickBooks refuses it.
        Return New Vendor With {.Name = vendorName}.Add(qbconn, qbResponse)
    End Function

    ''' <summary>
    ''' The expense lines of a purchase order: per product type the received units times the unit
    ''' cost on its inventory asset account (or the override account), the excise tax and the fees.
    ''' </summary>
    Private Function BillLines(be As BlazeEntity, po As PurchaseOrder, productTypes As Dictionary(Of String, String)) As List(Of TxnLine)
        Dim lines As New List(Of TxnLine)
        For Each item In po.items
            ' Every item's product type goes into the dictionary first, because the grouping below
            ' indexes productTypes directly.
            AddProductType(productTypes, item.productId, be.ShopKey)
        Next
        ' Each product type gives one line, in alphabetical order of the type.
        For Each type In po.items.GroupBy(Function(x) productTypes(x.productId)).OrderBy(Function(g) g.Key)
            ' An override account replaces the cross-reference for every type.
            Dim account As String = be.QBBillOverrideAccountID
            If String.IsNullOrEmpty(account) Then
                ' The cross-reference match ignores case and surrounding spaces, and a Nothing
                ' ProductXref list counts as empty.
                Dim xref = If(be.ProductXref, New List(Of ProductXref)).FirstOrDefault(Function(p) p.BlazeValue.Trim.ToUpper = type.Key.Trim.ToUpper)
                If xref IsNot Nothing Then account = xref.QbInventoryAssetListID
            End If
            ' For example, 10 units at 2.50 plus 4 units at 5.00 give 45.00.
            Dim amount As Decimal = type.Sum(Function(x) x.receivedQuantity * x.unitCost)
            ' Types that total zero are left out. With no account found, the line carries an empty
            ' account ID.
            If amount <> 0 Then lines.Add(New TxnLine With {.AccountListID = If(account, ""), .Desc = type.Key, .Amount = amount})
        Next
        ' Excise tax and fees are totaled over all items of the order, and each gets a single line
        ' on its own account.
        Dim excise As Decimal = po.items.Sum(Function(x) x.exciseTax)
        If excise <> 0 Then lines.Add(New TxnLine With {.AccountListID = be.QBBillExciseCOGSAccountID, .Desc = "Excise Tax", .Amount = excise})
        Dim fees As Decimal = po.items.Sum(Function(x) x.fees)
        If fees <> 0 Then lines.Add(New TxnLine With {.AccountListID = be.QbBillFeesAccountID, .Desc = "Fees", .Amount = fees})
        Return lines
    End Function

#End Region

End Class
