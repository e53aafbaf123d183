Imports System.IO
Imports Blaze_to_QBD

''' <summary>File &gt; Delete Transactions.</summary>
Public Class DeleteTransactionsTests

    ''' <summary>Writes the receipts of 13 and 14 December, then opens Delete Transactions from the
    ''' main window and lets work fill it in and press its buttons; returns the messages shown.</summary>
    Private Shared Function WithDeleteWindow(root As String, work As Action(Of DeleteTransactions)) As List(Of String)
        ' Receipts are processed first, with a 14 December cutoff, so the company file holds
        ' receipts and journal entries for the 13th and 14th before the delete window opens.
        Using frm As Main = StartMain()
            frm.cmbSelectLocation.SelectedIndex = 0
            frm.cbCutoffDate.Checked = True
            frm.dtpCutoffDate.Value = #12/14/2026#
            Answering(Sub() frm.btnProcessReceipts.PerformClick())
            ' DialogResult.Yes is passed to Answering as the reply. The callback receives the
            ' window, runs work and then presses Exit, so the menu click can finish and the
            ' messages can be returned.
            Return Answering(Sub() frm.DeleteTransactionsToolStripMenuItem.PerformClick(), DialogResult.Yes,
                             Sub(window)
                                 work(CType(window, DeleteTransactions))
                                 CType(window, DeleteTransactions).btnExit.PerformClick()
                             End Sub)
        End Using
    End Function

    ''' <summary>
    ''' Sets the entity index (-1 leaves none selected), the Sales Receipts type and the date range
    ''' used by the next press of Delete; the later test shows both end dates are included.
    ''' </summary>
    Private Shared Sub Choose(window As DeleteTransactions, entity As Integer, fromDate As Date, toDate As Date)
        window.cmbEntity.SelectedIndex = entity
        window.cmbTrxType.SelectedItem = "Sales Receipts"
        window.dtFromDate.Value = fromDate
        window.dtToDate.Value = toDate
    End Sub

    <Fact>
    Public Sub DeletesTheReceiptsOfTheChosenDaysOnly()
        Dim root As String = NewSample()
        Dim said = WithDeleteWindow(root, Sub(window)
                                              ' Only the receipt of the 14th is deleted. The
                                              ' receipt of the 13th stays, and both journal
                                              ' entries remain, since only Sales Receipts were
                                              ' chosen.
                                              Choose(window, 0, #12/14/2026#, #12/14/2026#)
                                              window.btnDelete.PerformClick()
                                              Assert.Equal("1 Sales Receipts deleted", window.lblStatus.Text)
                                          End Sub)
        Assert.Equal("1 Sales Receipts deleted", said.Last())
        Assert.Equal({"20261213"}, RefNumbers(root, "SalesReceipt"))
        Assert.Equal({"20261213", "20261214"}, RefNumbers(root, "JournalEntry"))
        Assert.Contains("1 Sales Receipts deleted for Green Leaf Main", TodaysLog(root))
    End Sub

    <Fact>
    Public Sub NeedsAnEntityAndFromNotAfterToAndKeepsWhatOthersWrote()
        Dim root As String = NewSample()
        Dim company = CompanyFile(root)
        ' A receipt dated 14 December that the program did not write is saved into the company
        ' file. The final delete over the 13th to the 14th must therefore remove 2 receipts, not
        ' 3, and leave M-1.
        company.Root.Add(New XElement("SalesReceipt", New XAttribute("TxnID", "MANUAL-1"), New XAttribute("TxnDate", "2026-12-14"),
                                      New XAttribute("RefNumber", "M-1"), New XAttribute("Memo", "Entered by hand"), New XAttribute("CustomerListID", "80000010-1700000000")))
        company.Save(Path.Combine(root, "qb", "GreenLeaf.qbw.xml"))

        Dim said = WithDeleteWindow(root, Sub(window)
                                              ' The three presses give, in turn, a missing-entity
                                              ' message, a from-after-to message and then the real
                                              ' delete. The first two remove nothing, so the third
                                              ' still finds both receipts.
                                              Choose(window, -1, #12/13/2026#, #12/14/2026#)
                                              window.btnDelete.PerformClick()
                                              Choose(window, 0, #12/14/2026#, #12/13/2026#)
                                              window.btnDelete.PerformClick()
                                              Choose(window, 0, #12/13/2026#, #12/14/2026#)
                                              window.btnDelete.PerformClick()
                                          End Sub)
        Assert.Equal("Please select an Entity.", said(0))
        Assert.Equal("The From Date cannot be after the To Date.", said(1))
        Assert.Equal("2 Sales Receipts deleted", said.Last())
        Assert.Equal({"M-1"}, RefNumbers(root, "SalesReceipt"))
    End Sub

End Class
