Imports System.IO
Imports Blaze_to_QBD

''' <summary>The Bills button: bills and vendor credits.</summary>
Public Class BillTests

    ''' <summary>
    ''' Starts the main window, picks the first location unless choose is False, and sets the cutoff
    ''' only when one is given. It then presses Bills and returns what Answering collects from that
    ''' click. The window is disposed when the Using block ends.
    ''' </summary>
    Private Shared Function ProcessBills(Optional cutoff As Date? = Nothing, Optional choose As Boolean = True) As List(Of String)
        Using frm As Main = StartMain()
            If choose Then frm.cmbSelectLocation.SelectedIndex = 0
            If cutoff.HasValue Then
                frm.cbCutoffDate.Checked = True
                frm.dtpCutoffDate.Value = cutoff.Value
            End If
            Return Answering(Sub() frm.btnProcessBills.PerformClick())
        End Using
    End Function

    ''' <summary>
    ''' Gives each transaction with this element name in the company file as "date refnumber", in
    ''' file order, which is the order the assertions compare.
    ''' </summary>
    Private Shared Function Transactions(root As String, txnType As String) As IEnumerable(Of String)
        Return CompanyFile(root).Root.Elements(txnType).Select(Function(t) CStr(t.Attribute("TxnDate")) & " " & CStr(t.Attribute("RefNumber")))
    End Function

    <Fact>
    Public Sub BillsAndVendorCreditsFromTheCompletedPurchaseOrders()
        Dim root As String = NewSample()
        ' The cutoff of 15 December takes in both bills, dated the 13th and 14th, and the vendor
        ' credit of the 15th. A single completion message is expected.
        Assert.Equal({"Bills processing is completed"}, ProcessBills(cutoff:=#12/15/2026#))

        Assert.Equal({"2026-12-13 INV-7781", "2026-12-14 102"}, Transactions(root, "Bill"))
        Assert.Equal({"2026-12-15 RTV-15"}, Transactions(root, "VendorCredit"))
        Dim bill = CompanyLines(root, "Bill", "INV-7781")
        ' Bill lines are keyed by description: for INV-7781 each product, the excise tax and the
        ' fees keep a line of their own.
        Assert.Equal(150D, bill("Flower"))
        Assert.Equal(160D, bill("Edibles"))
        Assert.Equal(22.5D, bill("Excise Tax"))
        Assert.Equal(5D, bill("Fees"))
        Assert.Equal(40D, CompanyLines(root, "VendorCredit", "RTV-15")("Edibles"))

        Dim company = CompanyFile(root).Root
        Dim first = company.Element("Bill")
        Assert.Equal("Blaze PO 101", CStr(first.Attribute("Memo")))
        Assert.Equal("80000006-1700000000", CStr(first.Attribute("APAccountListID")))
        Assert.Equal("80000004-1700000000", CStr(first.Elements("Line").Single(Function(l) CStr(l.Attribute("Desc")) = "Flower").Attribute("AccountListID")))
        ' The vendor already in the file is used; the other is added under its adjusted name (41
        ' characters at most, cut before the colon).
        Assert.Equal("80000020-1700000000", CStr(first.Attribute("VendorListID")))
        ' Exactly one vendor may carry the adjusted name, and the last bill must point at that
        ' vendor's ListID.
        Dim added = company.Elements("Vendor").Single(Function(v) CStr(v.Attribute("Name")) = "Sunrise Cultivation Collective")
        Assert.Equal(CStr(added.Attribute("ListID")), CStr(company.Elements("Bill").Last.Attribute("VendorListID")))
        ' Single fails if the vendor already in the file was added again.
        Assert.Single(company.Elements("Vendor").Where(Function(v) CStr(v.Attribute("Name")) = "Green Valley Farms"))

        ' The settings are read back from disk, so both dates must have been saved, each set to
        ' the cutoff.
        Dim be = New AppClassHelper.AppSettings(Path.Combine(root, "shared")).BlazeEntitySettings(0)
        Assert.Equal(#12/15/2026#, be.BillLastProcessed)
        Assert.Equal(#12/15/2026#, be.BillCreditLastProcessed)
    End Sub

    <Fact>
    Public Sub TheBillDateSettingPicksWhichDateOfThePurchaseOrderCounts()
        ' Each choice starts from a fresh sample, with 9 December as last processed and a 12
        ' December cutoff. Create Date and <Not Selected> give the same two bills, dated the 10th
        ' and 11th. Delivery Date gives only INV-7781, dated the 12th. Completed Date gives none.
        For Each choice In {"Create Date", "<Not Selected>", "Delivery Date", "Completed Date"}
            Dim root As String = NewSample()
            ChangeSettings(root, Sub(settings)
                                     settings.BlazeEntitySettings(0).BillDate = choice
                                     settings.BlazeEntitySettings(0).BillLastProcessed = #12/9/2026#
                                 End Sub)
            ProcessBills(cutoff:=#12/12/2026#)
            Dim expected = If(choice = "Delivery Date", {"2026-12-12 INV-7781"}, If(choice = "Completed Date", New String() {}, {"2026-12-10 INV-7781", "2026-12-11 102"}))
            Assert.Equal(expected, Transactions(root, "Bill"))
        Next
    End Sub

    <Fact>
    Public Sub AlwaysUsePONoPutsThePurchaseOrderNumberInTheRefNumber()
        Dim root As String = NewSample()
        ChangeSettings(root, Sub(settings) settings.BlazeEntitySettings(0).AlwaysUsePONo = True)
        ' The 13 December cutoff keeps only the bill for purchase order 101, and its RefNumber
        ' becomes 101 in place of INV-7781.
        ProcessBills(cutoff:=#12/13/2026#)
        Assert.Equal({"2026-12-13 101"}, Transactions(root, "Bill"))
    End Sub

    <Fact>
    Public Sub NoLocationChosenIsSaidAndNothingIsWritten()
        Dim root As String = NewSample()
        ' With no location chosen the message is the only outcome, and no bill is written.
        Assert.Equal({"Please select a Location to process."}, ProcessBills(choose:=False))
        Assert.Empty(Transactions(root, "Bill"))
    End Sub

End Class
