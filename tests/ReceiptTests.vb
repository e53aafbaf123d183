Imports System.IO
Imports Blaze_to_QBD

''' <summary>The Receipts button and the unattended run.</summary>
Public Class ReceiptTests

    ''' <summary>Starts the program, chooses the sample location and presses Receipts with the days
    ''' given by the cutoff date (or a single date); returns the messages shown.</summary>
    Private Shared Function ProcessReceipts(Optional cutoff As Date? = Nothing, Optional singleDate As Date? = Nothing) As List(Of String)
        ' Each call opens a new main window, so the settings and the company file are read from
        ' disk again. The cutoff and the single date are set only when given.
        Using frm As Main = StartMain()
            frm.cmbSelectLocation.SelectedIndex = 0
            If cutoff.HasValue Then
                frm.cbCutoffDate.Checked = True
                frm.dtpCutoffDate.Value = cutoff.Value
            End If
            If singleDate.HasValue Then
                frm.cbSingleDate.Checked = True
                frm.dtReceipts.Value = singleDate.Value
            End If
            Return Answering(Sub() frm.btnProcessReceipts.PerformClick())
        End Using
    End Function

    ''' <summary>
    ''' Reads the sample location's saved last-processed receipt date straight from the settings
    ''' file on disk.
    ''' </summary>
    Private Shared Function LastProcessed(root As String) As Date
        Return New AppClassHelper.AppSettings(Path.Combine(root, "shared")).BlazeEntitySettings(0).ReceiptLastProcessed
    End Function

    <Fact>
    Public Sub ReceiptsWriteTheDaysSalesReceiptAndCostJournalEntry()
        Dim root As String = NewSample()
        ' Last processed is 12 December in the sample, so a 13 December cutoff writes exactly one
        ' day.
        Assert.Equal({"Receipts processing is completed"}, ProcessReceipts(cutoff:=#12/13/2026#))

        ' Lines are keyed by description, and products, taxes, fees, tips, discounts and rounding
        ' each get a line of their own. The day has no federal tax, so no line is written for it.
        Dim receipt = CompanyLines(root, "SalesReceipt", "20261213")
        Assert.Equal(18D, receipt("Edibles"))
        Assert.Equal(100D, receipt("Flower"))
        Assert.Equal(13.2D, receipt("AL Excise Tax"))
        Assert.Equal(7.08D, receipt("State Tax"))
        Assert.False(receipt.ContainsKey("Federal Tax"))
        Assert.Equal(1.5D, receipt("Card Fees"))
        Assert.Equal(5D, receipt("Delivery Fees"))
        Assert.Equal(2D, receipt("Tips"))
        Assert.Equal(-1D, receipt("Delivery Discount"))
        Assert.Equal(0.2D, receipt("Round Up"))
        Assert.Equal(153.12D, receipt("Subtotal"))
        ' Cash Payment is present with 0, so a mapped payment type that took nothing that day
        ' still gets a line.
        Assert.Equal(0D, receipt("Cash Payment"))
        Dim receiptXml = CompanyFile(root).Root.Element("SalesReceipt")
        Assert.Equal("80000010-1700000000", CStr(receiptXml.Attribute("CustomerListID")))
        Assert.Equal("Blaze Receipts " & #12/13/2026#.ToShortDateString, CStr(receiptXml.Attribute("Memo")))
        ' The lines for this item carry amounts that add up to -109.12 for the day.
        Assert.Equal(-109.12D, receiptXml.Elements("Line").Where(Function(l) CStr(l.Attribute("ItemListID")) = "80000050-1700000000").Sum(Function(l) CDec(l.Attribute("Amount"))))

        Dim cost = CompanyFile(root).Root.Element("JournalEntry").Elements("Line").ToList()
        ' The cost entry pairs each debit with a credit of the same amount, 42.00 and 8.00, so
        ' debits and credits both total 50.00. Both sides are sorted so the comparison does not
        ' depend on line order.
        Assert.Equal({"8000000A-1700000000 True 42.00", "80000004-1700000000 False 42.00", "8000000B-1700000000 True 8.00", "80000005-1700000000 False 8.00"}.OrderBy(Function(x) x),
                     cost.Select(Function(l) CStr(l.Attribute("AccountListID")) & " " & CBool(l.Attribute("IsDebit")) & " " & CStr(l.Attribute("Amount"))).OrderBy(Function(x) x))

        Assert.Equal(#12/13/2026#, LastProcessed(root))
        ' The log names each transaction, here 1002, with its type and its payment.
        Assert.Contains("Transaction 1002 Sale Medical Credit Card", TodaysLog(root))
    End Sub

    <Fact>
    Public Sub TheDaysAreThoseAfterTheLastProcessedOrTheSingleDateOrYesterday()
        Dim root As String = NewSample()
        ' From last processed, 12 December, up to the 14 December cutoff, one receipt per day is
        ' written and the saved date moves to the 14th.
        ProcessReceipts(cutoff:=#12/14/2026#)
        Assert.Equal({"20261213", "20261214"}, RefNumbers(root, "SalesReceipt"))
        Assert.Equal(#12/14/2026#, LastProcessed(root))

        ' A single date writes that day again as a second 20261213 receipt and leaves the saved
        ' date at the 14th.
        ProcessReceipts(singleDate:=#12/13/2026#)
        Assert.Equal({"20261213", "20261214", "20261213"}, RefNumbers(root, "SalesReceipt"))
        Assert.Equal(#12/14/2026#, LastProcessed(root))

        root = NewSample()
        ' With no saved date, no cutoff and no single date, only yesterday is processed; the sales
        ' are moved to yesterday so that there is something to write.
        ShiftSalesToYesterday(root)
        ChangeSettings(root, Sub(settings) settings.BlazeEntitySettings(0).ReceiptLastProcessed = Nothing)
        ProcessReceipts()
        Assert.Equal({Date.Today.AddDays(-1).ToString("yyyyMMdd")}, RefNumbers(root, "SalesReceipt"))
        Assert.Equal(Date.Today.AddDays(-1), LastProcessed(root))
    End Sub

    <Fact>
    Public Sub DiscountsAndRefundsAreNettedIntoSalesUnlessShown()
        Dim root As String = NewSample()
        ' With the sample's settings, discounts and returns are netted into the product lines.
        ProcessReceipts(singleDate:=#12/14/2026#)
        Dim netted = CompanyLines(root, "SalesReceipt", "20261214")
        Assert.Equal(51D, netted("Edibles"))
        Assert.Equal(-35D, netted("Flower"))
        Assert.False(netted.ContainsKey("Discounts") OrElse netted.ContainsKey("Returns"))

        root = NewSample()
        ChangeSettings(root, Sub(settings)
                                 settings.BlazeEntitySettings(0).ShowDiscount = True
                                 settings.BlazeEntitySettings(0).ShowReturn = True
                             End Sub)
        ProcessReceipts(singleDate:=#12/14/2026#)
        ' When they are shown apart, Edibles 55 plus Discounts -4 gives the netted 51, and
        ' Flower's netted -35 becomes the Returns line. The subtotal is therefore unchanged.
        Dim shown = CompanyLines(root, "SalesReceipt", "20261214")
        Assert.Equal(55D, shown("Edibles"))
        Assert.False(shown.ContainsKey("Flower"))
        Assert.Equal(-4D, shown("Discounts"))
        Assert.Equal(-35D, shown("Returns"))
        Assert.Equal(netted("Subtotal"), shown("Subtotal"))
        ' With returns shown, the line for this item on the 14 December receipt carries 43.4.
        Dim refund = CompanyFile(root).Root.Element("SalesReceipt").Elements("Line").Single(Function(l) CStr(l.Attribute("ItemListID")) = "80000052-1700000000")
        Assert.Equal(43.4D, CDec(refund.Attribute("Amount")))
    End Sub

    <Fact>
    Public Sub TaxesGoOnOneLineUnlessSeparate()
        Dim root As String = NewSample()
        ' With SeparateTax off, the day's taxes are written as one Sales Tax line of 2.61 against
        ' a single item.
        ChangeSettings(root, Sub(settings) settings.BlazeEntitySettings(0).SeparateTax = False)
        ProcessReceipts(singleDate:=#12/14/2026#)
        Dim receipt = CompanyLines(root, "SalesReceipt", "20261214")
        Assert.Equal(2.61D, receipt("Sales Tax"))
        Assert.False(receipt.ContainsKey("State Tax"))
        Dim taxLine = CompanyFile(root).Root.Element("SalesReceipt").Elements("Line").Single(Function(l) CStr(l.Attribute("Desc")) = "Sales Tax")
        Assert.Equal("80000044-1700000000", CStr(taxLine.Attribute("ItemListID")))
    End Sub

    <Fact>
    Public Sub AdultAndMedicalBreakOutByGLAccountOrByClass()
        Dim root As String = NewSample()
        ChangeSettings(root, Sub(settings)
                                 settings.BlazeEntitySettings(0).BreakoutAdultMedical = True
                                 settings.BlazeEntitySettings(0).GroupAdultMedicalBy = "GL Account"
                                 settings.BlazeEntitySettings(0).GroupMedicalThirdPartyBy = "With MMIC"
                             End Sub)
        ' Grouped by GL account, the product lines split into adult and medical. On 13 December,
        ' Flower 100 becomes Adult 70 and Medical 30, and Edibles 18 is all adult.
        ProcessReceipts(singleDate:=#12/13/2026#)
        Dim byAccount = CompanyLines(root, "SalesReceipt", "20261213")
        Assert.Equal(18D, byAccount("Adult Edibles"))
        Assert.Equal(70D, byAccount("Adult Flower"))
        Assert.Equal(30D, byAccount("Medical Flower"))

        root = NewSample()
        ChangeSettings(root, Sub(settings)
                                 settings.BlazeEntitySettings(0).BreakoutAdultMedical = True
                                 settings.BlazeEntitySettings(0).GroupAdultMedicalBy = "Class"
                                 settings.BlazeEntitySettings(0).GroupMedicalThirdPartyBy = "Standalone"
                             End Sub)
        ProcessReceipts(singleDate:=#12/14/2026#)
        ' Grouped by class with Standalone, the 14th gives two receipts suffixed A and T, and only
        ' A carries a class. Their Edibles, 36 plus 15, make the 51 seen when netted.
        Dim receipts = CompanyFile(root).Root.Elements("SalesReceipt").ToDictionary(Function(r) CStr(r.Attribute("RefNumber")))
        Assert.Equal({"20261214A", "20261214T"}, receipts.Keys.OrderBy(Function(k) k))
        Assert.Equal("80000030-1700000000", CStr(receipts("20261214A").Attribute("ClassListID")))
        Assert.Null(receipts("20261214T").Attribute("ClassListID"))
        Assert.Equal(15D, CompanyLines(root, "SalesReceipt", "20261214T")("Edibles"))
        Assert.Equal(36D, CompanyLines(root, "SalesReceipt", "20261214A")("Edibles"))
    End Sub

    <Fact>
    Public Sub AnUnmappedPaymentTypeIsLoggedAndLeftOut()
        Dim root As String = NewSample()
        ' Removing the Credit Card mapping keeps the cash line, drops the card payment line and
        ' logs the unmapped type.
        ChangeSettings(root, Sub(settings) settings.BlazeEntitySettings(0).PaymentItemXref.RemoveAll(Function(p) p.BlazeValue = "Credit Card"))
        ProcessReceipts(singleDate:=#12/13/2026#)
        Dim receipt = CompanyLines(root, "SalesReceipt", "20261213")
        Assert.True(receipt.ContainsKey("Cash Payment"))
        Assert.False(receipt.ContainsKey("Credit Card Payment"))
        Assert.Contains("Payment type Credit Card is not mapped", TodaysLog(root))
    End Sub

    <Fact>
    Public Sub AnItemQuickBooksDoesNotKnowStopsTheLocation()
        Dim root As String = NewSample()
        ' An item ListID that QuickBooks does not know makes the first day's receipt fail, with a
        ' message naming the receipt and the location. Nothing is written for either day, the
        ' saved date stays at 12 December, and the log holds the bad ID.
        ChangeSettings(root, Sub(settings) settings.BlazeEntitySettings(0).QbTipsItemID = "80009999-1700000000")
        Dim said = ProcessReceipts(cutoff:=#12/14/2026#)
        Assert.StartsWith("QuickBooks refused Sales receipt 20261213 of Green Leaf Main:" & vbLf & "Invalid argument.", said.Single())
        Assert.Empty(RefNumbers(root, "SalesReceipt"))
        Assert.Equal(#12/12/2026#, LastProcessed(root))
        Assert.Contains("80009999-1700000000", TodaysLog(root))
    End Sub

    <Fact>
    Public Sub NoLocationChosenIsSaid()
        NewSample()
        Using frm As Main = StartMain()
            ' -1 clears the selection, so pressing Receipts only reports that no location is
            ' chosen.
            frm.cmbSelectLocation.SelectedIndex = -1
            Assert.Equal({"Please select a Location to process."}, Answering(Sub() frm.btnProcessReceipts.PerformClick()))
        End Using
    End Sub

    <Fact>
    Public Sub TheUnattendedRunProcessesEveryLocationWithNoWindow()
        Dim root As String = NewSample()
        ShiftSalesToYesterday(root)
        ' The settings are also copied to BlazetoQBD.XML in the working folder. The executable
        ' runs under Mono with /auto, and MONO_IOMAP=all lets Mono resolve paths whatever their
        ' case.
        File.Copy(Path.Combine(root, "shared", SettingsFileName), Path.Combine(root, "shared", "BlazetoQBD.XML"), True)
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlazetoQBD.exe") & """ /auto") With {
            .UseShellExecute = False, .WorkingDirectory = Path.Combine(root, "shared")}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using run As Process = Process.Start(start)
            ' The run must end within 120 seconds and leave three receipts, and its log must show
            ' the location's end and the completed run.
            Assert.True(run.WaitForExit(120000))
        End Using
        Assert.Equal(3, RefNumbers(root, "SalesReceipt").Count())
        ' Exactly one BlazetoQBD log may exist in the shared Logs folder.
        Dim log As String = File.ReadAllText(Directory.GetFiles(Path.Combine(root, "shared", "Logs"), "BlazetoQBD_*.log").Single())
        Assert.Contains("End Processing Entity Green Leaf Main", log)
        Assert.Contains("Processing Completed", log)
    End Sub

End Class
