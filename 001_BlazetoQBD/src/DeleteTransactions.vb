Imports QBSDKHelperV2.QBSDKHelper

''' <summary>
''' Removes from an entity's QuickBooks file the transactions of one type, in a date range, that
''' this program wrote (their memo starts with "Blaze ").
''' </summary>
Public Class DeleteTransactions

    ''' <summary>The QuickBooks transaction type of each choice in cmbTrxType, in its order.</summary>
    Private ReadOnly txnTypes As String() = {"SalesReceipt", "JournalEntry", "Bill", "VendorCredit"}

    ''' <summary>Lists the entities of the settings; the first type and yesterday are chosen.</summary>
    Friend Sub LoadSettings()
        ' The combo box shows EntityName while SelectedItem stays the BlazeEntity, which
        ' btnDelete_Click casts back.
        cmbEntity.DisplayMember = "EntityName"
        cmbEntity.Items.Clear()
        For Each be As BlazeEntity In appSettings.BlazeEntitySettings
            cmbEntity.Items.Add(be)
        Next
        ' Index 0 selects txnTypes(0). The choices in cmbTrxType must keep the same order as
        ' txnTypes, because the delete uses the index.
        cmbTrxType.SelectedIndex = 0
        ' Both dates default to yesterday, a one-day range.
        dtFromDate.Value = Date.Today.AddDays(-1)
        dtToDate.Value = Date.Today.AddDays(-1)
        lblStatus.Text = ""
    End Sub

    ''' <summary>
    ''' The steps are: check the inputs, confirm with the user, reconnect to the entity's file,
    ''' query the chosen type in the range, and delete the matches one by one.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim be As BlazeEntity = TryCast(cmbEntity.SelectedItem, BlazeEntity)
        If be Is Nothing Then
            MessageBox.Show("Please select an Entity.", "Delete Transactions", MessageBoxButtons.OK)
            Exit Sub
        End If
        ' Only the date parts are compared, so the time of day is ignored.
        If dtFromDate.Value.Date > dtToDate.Value.Date Then
            MessageBox.Show("The From Date cannot be after the To Date.", "Delete Transactions", MessageBoxButtons.OK)
            Exit Sub
        End If
        Dim range As String = dtFromDate.Value.ToShortDateString & " to " & dtToDate.Value.ToShortDateString
        If MessageBox.Show("Delete the " & cmbTrxType.Text & " written for " & be.EntityName & " from " & range & "?", "Delete Transactions", MessageBoxButtons.YesNo) = DialogResult.No Then Exit Sub

        ' The shared connection is closed and ActiveQBFileAndPath is cleared, so OpenQBFile on the
        ' main form reconnects next time instead of matching this file.
        If qbconn IsNot Nothing Then qbconn.Close()
        ActiveQBFileAndPath = ""
        qbconn = New QBConnection()
        connInfo.UseCurrentOpenQBFile = useCurrentOpenQBFile
        connInfo.QbFileAndPath = be.QBFullFileName
        qbconn.Open(connInfo)
        If Not qbconn.isValidQBConnection(connInfo) Then
            lblStatus.Text = "Not connected to QuickBooks"
            MessageBox.Show("The QuickBooks file " & be.QBFullFileName & " could not be opened.", "Delete Transactions", MessageBoxButtons.OK)
            Exit Sub
        End If
        ' The path is recorded only after the connection proves valid.
        ActiveQBFileAndPath = be.QBFullFileName

        Dim query As New TransactionQuery With {.TxnType = txnTypes(cmbTrxType.SelectedIndex), .FromTxnDate = dtFromDate.Value.Date, .ToTxnDate = dtToDate.Value.Date}
        Dim deleted As Integer = 0
        ' Only memos that start with exactly "Blaze " are kept, case and trailing space included,
        ' as in the "Blaze PO " memos that ProcessBills writes. Transactions with no memo are
        ' skipped.
        For Each txn As Transaction In query.Query(qbconn, qbResponse).Where(Function(t) t.Memo IsNot Nothing AndAlso t.Memo.StartsWith("Blaze "))
            ' The first refusal is logged and shown, and the loop stops. Transactions deleted
            ' before it stay deleted, and deleted counts only those.
            If Not txn.Delete(qbconn, qbResponse) Then
                CommonMethod.LogEntry(logFile, "Could not delete " & txn.RefNumber & ": " & qbResponse.StatusMessage, True)
                MessageBox.Show("QuickBooks refused to delete " & txn.RefNumber & ":" & vbLf & qbResponse.StatusMessage, "Delete Transactions", MessageBoxButtons.OK)
                Exit For
            End If
            deleted += 1
        Next
        ' For example, "3 Bill deleted".
        lblStatus.Text = deleted & " " & cmbTrxType.Text & " deleted"
        CommonMethod.LogEntry(logFile, lblStatus.Text & " for " & be.EntityName & " from " & range)
        MessageBox.Show(lblStatus.Text, "Delete Transactions", MessageBoxButtons.OK)
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

End Class
