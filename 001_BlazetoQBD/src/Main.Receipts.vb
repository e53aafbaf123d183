Imports BlazeAPIHelper.BlazeAPI
Imports BlazeAPIHelper.BlazeAPI.APITransactions
Imports QBSDKHelperV2.QBSDKHelper

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Receipts"

    ''' <summary>
    ''' Writes the location's Blaze sales into its QuickBooks file, a day at a time: one sales receipt
    ''' (one per group with the Class breakout) and one cost of goods sold journal entry. Each day
    ''' done moves ReceiptLastProcessed and is saved; a QuickBooks error stops the location.
    ''' </summary>
    Friend Sub ProcessReceipts(be As BlazeEntity)
        If Not StartEntity(be, "Receipts") Then Exit Sub

        Dim days As List(Of Date) = ProcessingDays(be.ReceiptLastProcessed, dtReceipts)
        Dim productTypes As New Dictionary(Of String, String)
        SetupProgressBar(pbTrxBatch, 0, days.Count)
        For Each day As Date In days
            lbltrxBatch.Text = day.ToShortDateString
            lbltrxBatch.Refresh()
            Dim sales As List(Of Value) = GetDayTransactions(be.ShopKey, day)
            CommonMethod.LogEntry(logFile, "Receipts " & be.EntityName & " " & day.ToShortDateString & ": " & sales.Count & " transactions")

            SetupProgressBar(pbTrxID, 0, sales.Count)
            For Each sale As Value In sales
                lbltrxID.Text = sale.transNo
                lbltrxID.Refresh()
                If appSettings.TrxLogging Then CommonMethod.LogEntry(logFile, "Transaction " & sale.transNo & " " & sale.transType & " " & sale.consumerType & " " & sale.cart.paymentOption & " " & sale.cart.total)
                For Each item As CartItem In sale.cart.items
                    AddProductType(productTypes, item.productId, be.ShopKey)
                Next
                IncrementProgressBar(pbTrxID)
            Next

            If sales.Count > 0 Then
                For Each group In ReceiptGroups(be, sales)
                    Dim receipt As New SalesReceipt With {.CustomerListID = be.QBReceiptCustomerItemID, .ClassListID = be.QBClassID,
                        .TxnDate = day, .RefNumber = day.ToString("yyyyMMdd"), .Memo = "Blaze Receipts " & day.ToShortDateString}
                    If group.Key <> "" AndAlso be.GroupAdultMedicalBy = "Class" Then
                        receipt.RefNumber &= group.Key.Substring(0, 1)
                        Dim classQuery As New ClassQuery
                        classQuery.FullNameList.Add(group.Key)
                        Dim groupClass = classQuery.Query(qbconn, qbResponse)
                        If groupClass.Count = 1 Then receipt.ClassListID = groupClass(0).ListID
                    End If
                    If String.IsNullOrEmpty(receipt.ClassListID) Then receipt.ClassListID = Nothing
                    receipt.Lines = ReceiptLines(be, group.ToList(), productTypes)
                    If receipt.Add(qbconn, qbResponse) Is Nothing Then
                        ReportQBError("Sales receipt " & receipt.RefNumber & " of " & be.EntityName)
                        Exit Sub
                    End If
                    CommonMethod.LogEntry(logFile, "Sales receipt " & receipt.RefNumber & " written")
                Next

                Dim cost As New JournalEntry With {.TxnDate = day, .RefNumber = day.ToString("yyyyMMdd"), .Memo = "Blaze COGS " & day.ToShortDateString,
                    .Lines = CostLines(be, sales, productTypes)}
                If cost.Lines.Count > 0 Then
                    If cost.Add(qbconn, qbResponse) Is Nothing Then
                        ReportQBError("Cost journal entry " & cost.RefNumber & " of " & be.EntityName)
                        Exit Sub
                    End If
                    CommonMethod.LogEntry(logFile, "Cost journal entry " & cost.RefNumber & " written")
                End If
            End If

            If Not cbSingleDate.Checked Then
                be.ReceiptLastProcessed = day
                appSettings.Save(strXMLAppSettingsFullFileName)
            End If
            IncrementProgressBar(pbTrxBatch)
        Next
        CommonMethod.LogEntry(logFile, "Receipts " & be.EntityName & " done")
    End Sub

    ''' <summary>The day's transactions, read 100 a page.</summary>
    Private Function GetDayTransactions(shopKey As String, day As Date) As List(Of Value)
        Dim sales As New List(Of Value)
        Dim page As APITransactions.Transaction
        Do
            page = GetTransactions("YOUR_BLAZE_API_KEY", shopKey, day.ToShortDateString, sales.Count.ToString, "100")
            sales.AddRange(page.values)
        Loop While page.values.Count = 100
        Return sales
    End Function

    ''' <summary>
    ''' The sales of one receipt each. Without the Adult/Medical breakout by Class all go on one
    ''' receipt (group ""); with it, Adult, Medical and Third Party (Standalone) each get one.
    ''' </summary>
    Private Function ReceiptGroups(be As BlazeEntity, sales As List(Of Value)) As IEnumerable(Of IGrouping(Of String, Value))
        Return sales.GroupBy(Function(sale) If(be.BreakoutAdultMedical AndAlso be.GroupAdultMedicalBy = "Class", ConsumerGroup(be, sale), ""))
    End Function

    Private Function ConsumerGroup(be As BlazeEntity, sale As Value) As String
        If sale.consumerType = "Adult" Then Return "Adult"
        If sale.consumerType = "Medical" Then Return "Medical"
        If be.GroupMedicalThirdPartyBy = "With Adult" Then Return "Adult"
        If be.GroupMedicalThirdPartyBy = "Standalone" Then Return "Third Party"
        Return "Medical"
    End Function

    Private Shared Function Sign(sale As Value) As Decimal
        Return If(sale.transType = "Refund", -1D, 1D)
    End Function

    ''' <summary>The tax of one Blaze tax name.</summary>
    Private Shared Function TaxAmount(taxes As Taxes, taxName As String) As Decimal
        Select Case taxName.Trim.ToUpper
            Case "CITY" : Return taxes.cityTax
            Case "STATE" : Return taxes.stateTax
            Case "COUNTY" : Return taxes.countyTax
            Case "FEDERAL" : Return taxes.federalTax
            Case "AL EXCISE" : Return taxes.alExciseTax
            Case "NAL EXCISE" : Return taxes.nalExciseTax
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' The lines of one sales receipt: sales by product type, discounts, taxes, fees, tips,
    ''' adjustments, delivery discounts, round-up, returns, the subtotal and the payments.
    ''' </summary>
    Private Function ReceiptLines(be As BlazeEntity, sales As List(Of Value), productTypes As Dictionary(Of String, String)) As List(Of TxnLine)
        Dim lines As New List(Of TxnLine)
        Dim addLine = Sub(itemID As String, desc As String, amount As Decimal)
                          If amount <> 0 Then lines.Add(New TxnLine With {.ItemListID = itemID, .Desc = desc, .Amount = amount})
                      End Sub
        Dim showDiscount As Boolean = be.ShowDiscount.GetValueOrDefault
        Dim showReturn As Boolean = be.ShowReturn.GetValueOrDefault
        Dim byGLAccount As Boolean = be.BreakoutAdultMedical.GetValueOrDefault AndAlso be.GroupAdultMedicalBy <> "Class"
        Dim items = sales.SelectMany(Function(sale) sale.cart.items.Select(Function(item) New With {sale, item}))

        ' Sales by product type; refunds are netted in unless returns are shown on their own line.
        Dim salesByType = items.Where(Function(x) Not (showReturn AndAlso x.sale.transType = "Refund")).
            GroupBy(Function(x) If(byGLAccount, ConsumerGroup(be, x.sale) & " ", "") & productTypes(x.item.productId))
        For Each type In salesByType.OrderBy(Function(g) g.Key)
            addLine(be.QBTotalSalesOffsetItemID, type.Key, type.Sum(Function(x) Sign(x.sale) * (x.item.sales - If(showDiscount, 0, x.item.discount))))
        Next
        If showDiscount Then addLine(be.QBDiscountItemID, "Discounts", -items.Where(Function(x) Not (showReturn AndAlso x.sale.transType = "Refund")).Sum(Function(x) Sign(x.sale) * x.item.discount))
        If showReturn Then addLine(be.QBReturnItemID, "Returns", -items.Where(Function(x) x.sale.transType = "Refund").Sum(Function(x) x.item.sales - x.item.discount))

        ' Taxes: each included tax on its own line, or their total on the first included tax's item.
        Dim included = If(be.TaxItemXref, New List(Of BlazeXref)).Where(Function(t) t.Include AndAlso Not String.IsNullOrEmpty(t.QBListID)).ToList()
        Dim taxTotal = Function(taxName As String) items.Sum(Function(x) Sign(x.sale) * TaxAmount(x.item.taxes, taxName))
        If be.SeparateTax.GetValueOrDefault Then
            For Each tax In included
                addLine(tax.QBListID, tax.BlazeValue & " Tax", taxTotal(tax.BlazeValue))
            Next
        ElseIf included.Count > 0 Then
            addLine(included(0).QBListID, "Sales Tax", included.Sum(Function(t) taxTotal(t.BlazeValue)))
        End If

        Dim cartTotal = Function(amount As Func(Of Cart, Decimal)) sales.Sum(Function(sale) Sign(sale) * amount(sale.cart))
        addLine(be.QbCardFeesItemID, "Card Fees", cartTotal(Function(c) c.creditCardFee))
        addLine(be.QbDeliveryFeesItemID, "Delivery Fees", cartTotal(Function(c) c.deliveryFee))
        addLine(be.QbTipsItemID, "Tips", cartTotal(Function(c) c.tipAmount))
        addLine(be.QbAdjItemID, "Adjustments", cartTotal(Function(c) c.adjustmentAmount))
        addLine(be.QbDeliveryDiscountItemID, "Delivery Discount", -cartTotal(Function(c) c.deliveryDiscount))
        If be.ShowRoundUp.GetValueOrDefault Then addLine(be.QbRoundUpItemID, "Round Up", cartTotal(Function(c) c.roundAmount))

        lines.Add(New TxnLine With {.ItemListID = be.QBSubtotalItemID, .Desc = "Subtotal", .Amount = lines.Sum(Function(l) l.Amount)})

        ' Payments by payment type: the payment item takes what was paid, the refund item what was
        ' refunded, and the offset item balances both.
        For Each payment In sales.GroupBy(Function(sale) sale.cart.paymentOption.Trim.ToUpper)
            Dim paymentName As String = payment.First.cart.paymentOption.Trim
            Dim xref = If(be.PaymentItemXref, New List(Of PaymentXref)).FirstOrDefault(Function(p) p.BlazeValue.Trim.ToUpper = payment.Key)
            If xref Is Nothing Then
                CommonMethod.LogEntry(logFile, "Payment type " & paymentName & " is not mapped to QuickBooks items; its payment lines are left out of the receipt", True)
                Continue For
            End If
            Dim paid As Decimal = payment.Where(Function(sale) sale.transType <> "Refund").Sum(Function(sale) sale.cart.total)
            Dim refunded As Decimal = payment.Where(Function(sale) sale.transType = "Refund").Sum(Function(sale) sale.cart.total)
            addLine(xref.QBPaymentItemListID, paymentName & " Payment", -paid)
            addLine(xref.QBPaymentOffsetListID, paymentName & " Payment", paid)
            addLine(xref.QbRefundItemListID, paymentName & " Refund", refunded)
            addLine(xref.QBPaymentOffsetListID, paymentName & " Refund", -refunded)
        Next
        Return lines
    End Function

    ''' <summary>
    ''' The day's cost of goods sold: per product type with a product map, its cost (and, with
    ''' ExciseInCOGS, its excise taxes) debited to its COGS account and credited to its inventory
    ''' asset account.
    ''' </summary>
    Private Function CostLines(be As BlazeEntity, sales As List(Of Value), productTypes As Dictionary(Of String, String)) As List(Of TxnLine)
        Dim lines As New List(Of TxnLine)
        Dim items = sales.SelectMany(Function(sale) sale.cart.items.Select(Function(item) New With {sale, item}))
        For Each type In items.GroupBy(Function(x) productTypes(x.item.productId)).OrderBy(Function(g) g.Key)
            Dim xref = If(be.ProductXref, New List(Of ProductXref)).FirstOrDefault(Function(p) p.BlazeValue.Trim.ToUpper = type.Key.Trim.ToUpper)
            If xref Is Nothing Then Continue For
            Dim amount As Decimal = type.Sum(Function(x) Sign(x.sale) * (x.item.cost + If(be.ExciseInCOGS.GetValueOrDefault, x.item.taxes.alExciseTax + x.item.taxes.nalExciseTax, 0)))
            If amount = 0 Then Continue For
            lines.Add(New TxnLine With {.AccountListID = xref.QbCostOfGoodsSoldListID, .Desc = type.Key, .Amount = Math.Abs(amount), .IsDebit = amount > 0})
            lines.Add(New TxnLine With {.AccountListID = xref.QbInventoryAssetListID, .Desc = type.Key, .Amount = Math.Abs(amount), .IsDebit = amount < 0})
        Next
        Return lines
    End Function

#End Region

#Region "Shared by receipts and bills"

    ''' <summary>
    ''' Checks that a location is chosen and opens its QuickBooks file; says why not otherwise
    ''' (only in the log when the window is hidden).
    ''' </summary>
    Private Function StartEntity(be As BlazeEntity, job As String) As Boolean
        dbErrMessage = ""
        If be Is Nothing Then
            dbErrMessage = "Please select a Location to process."
        Else
            CommonMethod.LogEntry(logFile, job & " for " & be.EntityName)
            OpenQBFile(If(be.QBFullFileName, ""))
            If String.IsNullOrEmpty(ActiveQBFileAndPath) Then dbErrMessage = "Not connected to the QuickBooks file of " & be.EntityName & ": " & be.QBFullFileName
        End If
        If dbErrMessage = "" Then Return True
        CommonMethod.LogEntry(logFile, dbErrMessage, True)
        If Not hideGUI Then MessageBox.Show(dbErrMessage, job, MessageBoxButtons.OK)
        Return False
    End Function

    ''' <summary>
    ''' The days to process: the single date when chosen; otherwise every day after the last
    ''' processed one through the cutoff date (when chosen) or yesterday, and only that last day
    ''' when none was processed yet.
    ''' </summary>
    Private Function ProcessingDays(lastProcessed As Date, singleDate As DateTimePicker) As List(Of Date)
        If cbSingleDate.Checked Then Return New List(Of Date) From {singleDate.Value.Date}
        Dim lastDay As Date = If(cbCutoffDate.Checked, dtpCutoffDate.Value.Date, Date.Today.AddDays(-1))
        Dim day As Date = If(lastProcessed = Nothing, lastDay, lastProcessed.Date.AddDays(1))
        Dim days As New List(Of Date)
        Do While day <= lastDay
            days.Add(day)
            day = day.AddDays(1)
        Loop
        Return days
    End Function

    ''' <summary>Notes the product type (its Blaze category) of a product not yet looked up.</summary>
    Private Sub AddProductType(productTypes As Dictionary(Of String, String), productId As String, shopKey As String)
        If productTypes.ContainsKey(productId) Then Exit Sub
        Dim product = GetProduct(productId, shopKey)
        productTypes(productId) = If(product Is Nothing OrElse product.category Is Nothing, "Uncategorized", product.category.name)
    End Sub

    ''' <summary>Logs and (with the window shown) shows QuickBooks's refusal.</summary>
    Private Sub ReportQBError(what As String)
        dbErrMessage = "QuickBooks refused " & what & ":" & vbLf & qbResponse.StatusMessage
        CommonMethod.LogEntry(logFile, dbErrMessage, True)
        If Not hideGUI Then MessageBox.Show(dbErrMessage, "QuickBooks Error", MessageBoxButtons.OK)
    End Sub

#End Region

End Class
