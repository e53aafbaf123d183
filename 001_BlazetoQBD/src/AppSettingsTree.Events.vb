' Event handlers for the settings form, which keep an in-memory entity record and a list of
' company-file entries in step with the controls. Most handlers copy one control's value into a
' currentEntity field, and each checks the initializing flag first so that filling controls from
' code does not write back. The same flag is set around code that changes controls itself, so that
' re-raised events are ignored. Two cross-reference grids validate each row, requiring both cells
' and a case-insensitive unique key, then rebuild a sorted list on currentEntity. The company-file
' handlers connect to the file that is currently open, match it against lbQBFiles, and add,
' replace or remove entries in qbFileInfoList before calling SaveSettings.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports System.Net.Mail
Imports QBSDKHelperV2.QBSDKHelper
Imports BlazeAPIHelper.BlazeAPIHelper
Imports System.Security.AccessControl

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When the chosen file differs from ActiveQBFileAndPath, any existing connection is closed and
    ''' the status label shows "Not Connected" before UpdateQBControls runs. The active file name is
    ''' then read back from qbconn, so it reflects whatever connection that call leaves.
    ''' </summary>
    Private Sub cmbEntityQBFile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEntityQBFile.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBFullFileName = cmbEntityQBFile.SelectedValue
            ' String.Equals is exact and case-sensitive, so a path that differs only in letter
            ' case still counts as a different file.
            If Not currentEntity.QBFullFileName.Equals(ActiveQBFileAndPath) Then
                ' An empty ActiveQBFileAndPath means nothing is connected yet, so the close step
                ' is skipped.
                If Not String.IsNullOrEmpty(ActiveQBFileAndPath) Then
                    lblQBFileStatus.ForeColor = Color.Red
                    lblQBFileStatus.Text = "Closing Connection to " + Path.GetFileName(ActiveQBFileAndPath)
                    ' Refresh repaints the label at once, because Close runs on the UI thread and
                    ' the message would otherwise not appear until the handler returns.
                    lblQBFileStatus.Refresh()
                    If qbconn IsNot Nothing Then qbconn.Close()
                    qbComp = Nothing
                    ActiveQBFileAndPath = ""
                    lblQBFileStatus.Text = "Not Connected"
                    lblQBFileStatus.Refresh()
                End If
            End If
            UpdateQBControls()
            ActiveQBFileAndPath = qbconn.CurrentQBCompanyFileName()

        End If
    End Sub

    ''' <summary>
    ''' This handler and the one-line handlers after it store SelectedValue as it stands, so with no
    ''' selection they store Nothing rather than an empty string.
    ''' </summary>
    Private Sub cmbQBClass_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbQBClass.SelectedIndexChanged
        If Not initializing Then currentEntity.QBClassID = cmbQBClass.SelectedValue
    End Sub

    Private Sub dtReceiptLastProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtReceiptLastProcessed.ValueChanged
        ' .Date drops the time part, so a value picked as 3:45 PM on a day is stored as midnight
        ' of that day. The other last-processed pickers below do the same.
        If Not initializing Then currentEntity.ReceiptLastProcessed = dtReceiptLastProcessed.Value.Date
    End Sub

    Private Sub dtBillLastProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtBillLastProcessed.ValueChanged
        If Not initializing Then currentEntity.BillLastProcessed = dtBillLastProcessed.Value.Date
    End Sub
    Private Sub dtBillCreditLastProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtBillCreditLastProcessed.ValueChanged
        If Not initializing Then currentEntity.BillCreditLastProcessed = dtBillCreditLastProcessed.Value.Date
    End Sub
    Private Sub dtDropLastProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtDropLastProcessed.ValueChanged
        If Not initializing Then currentEntity.DropLastProcessed = dtDropLastProcessed.Value.Date
    End Sub

    Private Sub dtInvAdjustProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtInvAdjustProcessed.ValueChanged
        If Not initializing Then currentEntity.InvAdjustLastProcessed = dtInvAdjustProcessed.Value.Date
    End Sub

    Private Sub cmbSalesRecCustomer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSalesRecCustomer.SelectedIndexChanged
        If Not initializing Then currentEntity.QBReceiptCustomerItemID = cmbSalesRecCustomer.SelectedValue
    End Sub

    Private Sub cmbDepositToAcct_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDepositToAcct.SelectedIndexChanged
        If Not initializing Then currentEntity.QBDepositToAccountID = cmbDepositToAcct.SelectedValue
    End Sub

    Private Sub cmbSubtotalItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSubtotalItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QBSubtotalItemID = cmbSubtotalItem.SelectedValue
    End Sub
    Private Sub cmbLoyaltyItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLoyaltyItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QBLoyaltyItemID = cmbLoyaltyItem.SelectedValue
    End Sub

    Private Sub cmbCardFeesItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCardFeesItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QbCardFeesItemID = cmbCardFeesItem.SelectedValue
    End Sub

    Private Sub cmbDeliveryFeesItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDeliveryFeesItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QbDeliveryFeesItemID = cmbDeliveryFeesItem.SelectedValue
    End Sub

    Private Sub cmbCreditItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCreditItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QbCreditItemID = cmbCreditItem.SelectedValue
    End Sub

    Private Sub cmbAdjustmentItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAdjustmentItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QbAdjustmentItemID = cmbAdjustmentItem.SelectedValue
    End Sub

    Private Sub cmbTotalSalesOffsetItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTotalSalesOffsetItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QBTotalSalesOffsetItemID = cmbTotalSalesOffsetItem.SelectedValue
    End Sub
    Private Sub cmbAdjItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAdjItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QbAdjItemID = cmbAdjItem.SelectedValue
    End Sub

    Private Sub cmbTipsItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipsItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QbTipsItemID = cmbTipsItem.SelectedValue
    End Sub

    Private Sub cmbDeliveryDiscountItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDeliveryDiscountItem.SelectedIndexChanged
        If Not initializing Then currentEntity.QbDeliveryDiscountItemID = cmbDeliveryDiscountItem.SelectedValue
    End Sub

    ''' <summary>
    ''' Checking the box is refused when qbDiscountItemList is empty. Setting Checked back to False
    ''' raises this event again, and that nested call stores False before the outer call stores
    ''' False once more.
    ''' </summary>
    Private Sub cbShowDiscount_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowDiscount.CheckedChanged
        If Not initializing Then
            If qbDiscountItemList.Count = 0 And cbShowDiscount.Checked = True Then
                cbShowDiscount.Checked = False
                MessageBox.Show("Discounts cannot be shown." + vbLf + "QuickBooks does not have an active Discount item.", "Show Discounts", MessageBoxButtons.OK)
            End If
            ' The final checkbox state is stored, whether the user's choice was kept or reverted.
            currentEntity.ShowDiscount = cbShowDiscount.Checked
        End If
    End Sub

    Private Sub cmbDiscountItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDiscountItem.SelectedIndexChanged
        If Not initializing Then
            ' A cleared combo has SelectedIndex -1, and its ID is stored as "" instead of Nothing.
            If cmbDiscountItem.SelectedIndex >= 0 Then
                currentEntity.QBDiscountItemID = cmbDiscountItem.SelectedValue
            Else
                currentEntity.QBDiscountItemID = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' This handler follows the discount handler, and it also clears the return item whenever the
    ''' box ends up unchecked. That way an unchecked setting never keeps a stale item ID.
    ''' </summary>
    Private Sub cbShowReturn_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowReturn.CheckedChanged
        If Not initializing Then
            If qbReturnItemList.Count = 0 And cbShowReturn.Checked = True Then
                cbShowReturn.Checked = False
                MessageBox.Show("Returns cannot be shown." + vbLf + "QuickBooks does not have an active Other Charge item.", "Show Returns", MessageBoxButtons.OK)
            End If
            If cbShowReturn.Checked = False Then
                ' Setting SelectedIndex to -1 can raise cmbReturnItem_SelectedIndexChanged, which
                ' stores "". The explicit assignment below covers the case where the combo was
                ' already cleared and no event fires.
                cmbReturnItem.SelectedIndex = -1
                currentEntity.QBReturnItemID = ""
            End If
            currentEntity.ShowReturn = cbShowReturn.Checked
            ' The label and combo are visible only while the feature is on, so an item can be
            ' picked only when it will be used.
            lblReturnItem.Visible = cbShowReturn.Checked
            cmbReturnItem.Visible = cbShowReturn.Checked
        End If
    End Sub

    ''' <summary>
    ''' This repeats the return-item logic for round-up, using qbRoundUpItemList and the round-up
    ''' item combo.
    ''' </summary>
    Private Sub cbRoundUp_CheckedChanged(sender As Object, e As EventArgs) Handles cbRoundUp.CheckedChanged
        If Not initializing Then
            If qbRoundUpItemList.Count = 0 And cbRoundUp.Checked = True Then
                cbRoundUp.Checked = False
                MessageBox.Show("Round Up cannot be shown." + vbLf + "QuickBooks does not have an active Other Charge item.", "Show Round Up", MessageBoxButtons.OK)
            End If
            If cbRoundUp.Checked = False Then
                cmbRoundUpItem.SelectedIndex = -1
                currentEntity.QbRoundUpItemID = ""
            End If
            currentEntity.ShowRoundUp = cbRoundUp.Checked
            lblRoundUp.Visible = cbRoundUp.Checked
            cmbRoundUpItem.Visible = cbRoundUp.Checked
        End If
    End Sub

    Private Sub cbDetailSalesCOGS_CheckedChanged(sender As Object, e As EventArgs) Handles cbDetailSalesCOGS.CheckedChanged
        If Not initializing Then
            currentEntity.DetailSalesCOGS = cbDetailSalesCOGS.Checked
        End If
    End Sub

    Private Sub cmbReturnItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbReturnItem.SelectedIndexChanged
        If Not initializing Then
            ' The ID is stored only for a real selection, and "" is stored when the combo is
            ' cleared. The round-up handler below uses the same rule.
            If cmbReturnItem.SelectedIndex >= 0 Then
                currentEntity.QBReturnItemID = cmbReturnItem.SelectedValue
            Else
                currentEntity.QBReturnItemID = ""
            End If
        End If
    End Sub

    Private Sub cmbRoundUpItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRoundUpItem.SelectedIndexChanged
        If Not initializing Then
            If cmbRoundUpItem.SelectedIndex >= 0 Then
                currentEntity.QbRoundUpItemID = cmbRoundUpItem.SelectedValue
            Else
                currentEntity.QbRoundUpItemID = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' These account combos follow the one-line pattern and store the selected account's value
    ''' directly.
    ''' </summary>
    Private Sub cmbBillAPAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBillAPAccount.SelectedIndexChanged
        If Not initializing Then currentEntity.QBBillAPAccountID = cmbBillAPAccount.SelectedValue
    End Sub
    Private Sub cmbBillExciseCOGSAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBillExciseCOGSAccount.SelectedIndexChanged
        If Not initializing Then currentEntity.QBBillExciseCOGSAccountID = cmbBillExciseCOGSAccount.SelectedValue
    End Sub

    Private Sub cmbBillFeesAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBillFeesAccount.SelectedIndexChanged
        If Not initializing Then currentEntity.QbBillFeesAccountID = cmbBillFeesAccount.SelectedValue
    End Sub

    Private Sub cmbInvAdjustInvAssetAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbInvAdjustInvAssetAccount.SelectedIndexChanged
        If Not initializing Then currentEntity.QBInvAdjustInvAssetAccountID = cmbInvAdjustInvAssetAccount.SelectedValue
    End Sub

    Private Sub cmbInvAdjustCOGSAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbInvAdjustCOGSAccount.SelectedIndexChanged
        If Not initializing Then currentEntity.QBInvAdjustCOGSAccountID = cmbInvAdjustCOGSAccount.SelectedValue
    End Sub

    Private Sub cmbBillOverrideAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBillOverrideAccount.SelectedIndexChanged
        If Not initializing Then currentEntity.QBBillOverrideAccountID = cmbBillOverrideAccount.SelectedValue
    End Sub

    ''' <summary>
    ''' The placeholder new row is skipped. The key cell is read through FormattedValue, trimmed and
    ''' upper-cased, and the account cell through Value, which is Nothing in an untouched row.
    ''' Setting e.Cancel keeps focus in the row until it is corrected.
    ''' </summary>
    Private Sub dgvDropXref_RowValidating(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvDropXref.RowValidating
        If Not initializing Then
            If Not dgvDropXref.Rows(e.RowIndex).IsNewRow Then
                Dim newBlazeVal As String = dgvDropXref.Rows(e.RowIndex).Cells(BlazeCashDropToFromIdx).FormattedValue.ToString().Trim().ToUpper()
                Dim newQBVal As String = ""
                If dgvDropXref.Rows(e.RowIndex).Cells(qbCashDropAcctIdx).Value IsNot Nothing Then
                    newQBVal = dgvDropXref.Rows(e.RowIndex).Cells(qbCashDropAcctIdx).Value.ToString().Trim().ToUpper()
                End If
                ' When both cells are blank, the blank key is the one reported.
                If String.IsNullOrEmpty(newBlazeVal) Or String.IsNullOrEmpty(newQBVal) Then
                    If String.IsNullOrEmpty(newBlazeVal) Then
                        MessageBox.Show("The Blaze To/From value cannot be blank")
                    Else
                        MessageBox.Show("Please select a QuickBooks G/L Account")
                    End If
                    e.Cancel = True
                Else
                    ' For Each gives no index, so rowIndex counts positions to skip the row being
                    ' validated.
                    Dim rowIndex As Integer = 0
                    For Each row As DataGridViewRow In dgvDropXref.Rows
                        If Not row.IsNewRow And e.RowIndex <> rowIndex Then
                            ' The comparison is case-insensitive after trimming, so " cash " in
                            ' the edited row matches an existing "CASH". The loop does not stop at
                            ' the first match, so each duplicate shows its own message.
                            If row.Cells(BlazeCashDropToFromIdx).FormattedValue.ToString().Trim().ToUpper() = newBlazeVal Then
                                MessageBox.Show("The Blaze To/From value '" + row.Cells(BlazeCashDropToFromIdx).FormattedValue.ToString().Trim() + "' is already in the cross reference table.")
                                e.Cancel = True
                            End If
                        End If
                        rowIndex += 1
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The whole list is rebuilt from the grid after every validated row rather than patching one
    ''' entry. currentEntity.CashDropXref is then replaced with the new list.
    ''' </summary>
    Private Sub dgvDropXref_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDropXref.RowValidated
        If Not initializing Then
            Dim newXrefList As New List(Of AppClassHelper.BlazeXref)
            For Each row As DataGridViewRow In dgvDropXref.Rows
                If Not row.IsNewRow Then
                    Dim newXrefRec As New AppClassHelper.BlazeXref
                    newXrefRec.BlazeValue = row.Cells(BlazeCashDropToFromIdx).Value.ToString().Trim()
                    newXrefRec.QBListID = row.Cells(qbCashDropAcctIdx).Value.ToString()
                    newXrefList.Add(newXrefRec)
                End If
            Next
            ' Lists with zero or one entry are already in order. Longer lists are sorted by
            ' upper-cased BlazeValue, so "bank", "ATM" and "Safe" become ATM, bank, Safe.
            If newXrefList.Count > 1 Then
                newXrefList.Sort(Function(x, y) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
            End If
            currentEntity.CashDropXref = newXrefList
        End If
    End Sub

    ''' <summary>
    ''' The placeholder row's account cell gets an empty string. RowValidating treats that the same
    ''' as no account selected.
    ''' </summary>
    Private Sub dgvDropXref_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDropXref.RowEnter
        If Not initializing Then
            If dgvDropXref.Rows(e.RowIndex).IsNewRow Then
                dgvDropXref.Rows(e.RowIndex).Cells(qbCashDropAcctIdx).Value = ""
            End If
        End If
    End Sub

    Private Sub cmbDropClearingAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDropClearingAccount.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBDropClearingAccountID = cmbDropClearingAccount.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' This handler mirrors the cash-drop grid check for inventory-adjust reasons. It requires a
    ''' reason and an account and rejects a reason already present in another row, ignoring case and
    ''' surrounding spaces.
    ''' </summary>
    Private Sub dgvInvAdjustXref_RowValidating(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvInvAdjustXref.RowValidating
        If Not initializing Then
            If Not dgvInvAdjustXref.Rows(e.RowIndex).IsNewRow Then
                Dim newBlazeVal As String = dgvInvAdjustXref.Rows(e.RowIndex).Cells(BlazeInvAdjustReasonIdx).FormattedValue.ToString().Trim().ToUpper()
                Dim newQBVal As String = ""
                If dgvInvAdjustXref.Rows(e.RowIndex).Cells(qbInvAdjustReasonAcctIdx).Value IsNot Nothing Then
                    newQBVal = dgvInvAdjustXref.Rows(e.RowIndex).Cells(qbInvAdjustReasonAcctIdx).Value.ToString().Trim().ToUpper()
                End If
                If String.IsNullOrEmpty(newBlazeVal) Or String.IsNullOrEmpty(newQBVal) Then
                    If String.IsNullOrEmpty(newBlazeVal) Then
                        MessageBox.Show("The Blaze Inv Adjust Reason value cannot be blank")
                    Else
                        MessageBox.Show("Please select a QuickBooks COGS Account")
                    End If
                    e.Cancel = True
                Else
                    Dim rowIndex As Integer = 0
                    For Each row As DataGridViewRow In dgvInvAdjustXref.Rows
                        If Not row.IsNewRow And e.RowIndex <> rowIndex Then
                            If row.Cells(BlazeInvAdjustReasonIdx).FormattedValue.ToString().Trim().ToUpper() = newBlazeVal Then
                                MessageBox.Show("The Blaze Inventory Adjust value '" + row.Cells(BlazeInvAdjustReasonIdx).FormattedValue.ToString().Trim() + "' is already in the cross reference table.")
                                e.Cancel = True
                            End If
                        End If
                        rowIndex += 1
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This rebuilds currentEntity.InvAdjustXref from every committed row and sorts it
    ''' case-insensitively by reason, as the cash-drop version does.
    ''' </summary>
    Private Sub dgvInvAdjustXref_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvInvAdjustXref.RowValidated
        If Not initializing Then
            Dim newXrefList As New List(Of AppClassHelper.BlazeXref)
            For Each row As DataGridViewRow In dgvInvAdjustXref.Rows
                If Not row.IsNewRow Then
                    Dim newXrefRec As New AppClassHelper.BlazeXref
                    newXrefRec.BlazeValue = row.Cells(BlazeInvAdjustReasonIdx).Value.ToString().Trim()
                    newXrefRec.QBListID = row.Cells(qbInvAdjustReasonAcctIdx).Value.ToString()
                    newXrefList.Add(newXrefRec)
                End If
            Next
            If newXrefList.Count > 1 Then
                newXrefList.Sort(Function(x, y) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
            End If
            currentEntity.InvAdjustXref = newXrefList
        End If
    End Sub

    ''' <summary>
    ''' The placeholder row's account cell starts as an empty string, so validation reports a
    ''' missing account rather than reading Nothing.
    ''' </summary>
    Private Sub dgvInvAdjustXref_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvInvAdjustXref.RowEnter
        If Not initializing Then
            If dgvInvAdjustXref.Rows(e.RowIndex).IsNewRow Then
                dgvInvAdjustXref.Rows(e.RowIndex).Cells(qbInvAdjustReasonAcctIdx).Value = ""
            End If
        End If
    End Sub

    Private Sub btnQBDesktop_Click(sender As Object, e As EventArgs) Handles btnQBDesktop.Click
        ' The button caption doubles as a mode flag. "New" clears the fields for a fresh entry,
        ' and any other caption, such as "Connect QB", attaches to the file that is currently
        ' open.
        If btnQBDesktop.Text = "New" Then
            ClearQBInfoFields()
        Else
            CheckOpenQBFile()
        End If
    End Sub

    ''' <summary>
    ''' This attaches to whichever company file is open, reads its company record, and fills the
    ''' screen fields. It then looks for a matching saved entry to select. If none matches, Save is
    ''' enabled so the file can be added. The connection is closed in Finally on every path, but
    ''' qbComp keeps the company read here.
    ''' </summary>
    Private Sub CheckOpenQBFile()
        ' When not initializing, clearing the selection raises lbQBFiles_SelectedIndexChanged.
        ' That resets the button to "Connect QB" and disables Save and Delete before the
        ' connection attempt.
        lbQBFiles.SelectedIndex = -1
        ' UseCurrentOpenQBFile is set on the shared connInfo before Open, so the connection
        ' targets the file already open and not a stored path.
        connInfo.UseCurrentOpenQBFile = True
        qbconn = New QBConnection()
        Dim qbOpen As Boolean = False
        Try

            qbconn.Open(connInfo)
            If qbconn.isValidQBConnection(connInfo) Then
                Dim companyQuery As New CompanyQuery
                qbComp = companyQuery.GetCompany(qbconn, qbResponse)
                qbOpen = True
            End If
            ' A Nothing file name means no company file is open, so only the prompt is shown and
            ' no fields are filled.
            If qbconn.CurrentQBCompanyFileName() Is Nothing Then
                MessageBox.Show("The QuickBooks file you want to add must be open." + vbLf + vbLf + "Please open QuickBooks as Admin and try again", "File Open Error", MessageBoxButtons.OK)
            Else
                ' With no loaded qbFileInfoList, there is nothing to match against, so the fields
                ' are filled and Save is enabled directly.
                If Not IsNothing(qbFileInfoList) Then
                    Try
                        Dim companyQuery As New CompanyQuery
                        qbComp = companyQuery.GetCompany(qbconn, qbResponse)
                        UpdateDeskTopScreenFields()
                        If qbFileInfoList IsNot Nothing Then
                            If qbFileInfoList.Count = 0 Then
                                btnSaveQBFiles.Enabled = True
                            Else
                                Dim rowIdx As Integer = 0
                                For Each fileInfo As AppClassHelper.QBFileInfo In lbQBFiles.Items
                                    ' Matching compares the saved QBPathOrRealm with the open file
                                    ' name exactly. Selecting the match raises the list's
                                    ' SelectedIndexChanged handler, which may reload the text
                                    ' boxes from saved settings.
                                    If fileInfo.QBPathOrRealm = qbconn.CurrentQBCompanyFileName() Then
                                        lbQBFiles.SelectedIndex = rowIdx
                                        btnQBDesktop.Text = "New"
                                        btnDelete.Enabled = True
                                        btnSaveQBFiles.Enabled = True
                                        Exit For
                                    End If
                                    rowIdx += 1
                                    ' Save is enabled once the last item is passed without a
                                    ' match. With 3 entries and none matching, rowIdx reaches 3,
                                    ' which equals Count. A match leaves the loop earlier through
                                    ' Exit For.
                                    If rowIdx = lbQBFiles.Items.Count Then btnSaveQBFiles.Enabled = True
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("Error reading the open QuickBooks file:" & vbLf & vbLf & ex.Message, "File Open Error", MessageBoxButtons.OK)
                    End Try
                Else
                    UpdateDeskTopScreenFields()
                    btnSaveQBFiles.Enabled = True
                End If
            End If
        Catch ex As Exception
            ' Only these two messages get a prompt to open QuickBooks; any other failure shows its
            ' own message. The connection is closed either way.
            If (((ex.Message.ToUpper.Contains("COULD NOT START QUICKBOOKS") Or ex.Message.ToUpper.Contains("QUICKBOOKS COMPANY DATA FILE IS NOT OPEN")))) Then
                MessageBox.Show("The QuickBooks file you want to add must be open." + vbLf + vbLf + "Please open QuickBooks as Admin and try again", "File Open Error", MessageBoxButtons.OK)
            Else
                MessageBox.Show("Error connecting to QuickBooks:" & vbLf & vbLf & ex.Message, "File Open Error", MessageBoxButtons.OK)
            End If
        Finally
            ' Closing here runs after success, after a handled error and after the file-not-open
            ' message alike.
            If qbconn IsNot Nothing Then qbconn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' This needs qbComp to be set and qbconn to be open, because the host query runs over the
    ''' connection. CheckOpenQBFile calls it before its Finally block closes the connection.
    ''' </summary>
    Private Sub UpdateDeskTopScreenFields()

        Dim hostQuery As New HostQuery
        txtQBCompanyName.Text = qbComp.CompanyName
        txtQBPathOrRealm.Text = qbconn.CurrentQBCompanyFileName()
        txtQBVersion.Text = hostQuery.GetHostQuery(qbconn, qbResponse).ProductName

    End Sub

    ''' <summary>
    ''' A selected entry is removed and a rebuilt one is appended, so editing B in [A, B, C] gives
    ''' [A, C, B]. SaveSettings runs even when the company name is blank and nothing was added.
    ''' </summary>
    Private Sub btnSaveQBFiles_Click(sender As Object, e As EventArgs) Handles btnSaveQBFiles.Click
        changemode = True
        If txtQBCompanyName.Text <> "" Then
            If lbQBFiles.SelectedIndex >= 0 Then
                qbFileInfoList.RemoveAt(lbQBFiles.SelectedIndex)
            End If
            UpdateCurrentLBQBFile()
        End If
        SaveSettings()
        btnDelete.Enabled = False
    End Sub

    ''' <summary>
    ''' This builds a new entry from the text boxes, not by editing the selected object. A new Guid
    ''' is assigned whenever the new instance has no Id or has Guid.Empty.
    ''' </summary>
    Private Sub UpdateCurrentLBQBFile()

        currentQBFileInfo = New AppClassHelper.QBFileInfo
        If Not currentQBFileInfo.Id.HasValue OrElse currentQBFileInfo.Id = Guid.Empty Then currentQBFileInfo.Id = Guid.NewGuid
        currentQBFileInfo.QBCompanyname = txtQBCompanyName.Text
        currentQBFileInfo.QBPathOrRealm = txtQBPathOrRealm.Text
        currentQBFileInfo.QBVersion = txtQBVersion.Text
        currentQBFileInfo.ReportingUser = txtQBReportUser.Text
        currentQBFileInfo.ReportingPassword = txtQBReportPassword.Text
        currentQBFileInfo.AuthTicket = TxtAuthTicket.Text
        currentQBFileInfo.RefreshToken = TxtRefreshToken.Text

        ' Active is stored as the inverse of the Inactive checkbox.
        If cbInactive.Checked = True Then
            currentQBFileInfo.Active = False
        Else
            currentQBFileInfo.Active = True
        End If
        qbFileInfoList.Add(currentQBFileInfo)
        ' initialQBFileInfo points to the same object that was just added. The pending-changes
        ' comparison in lbQBFiles_SelectedIndexChanged therefore finds no difference right after a
        ' save.
        initialQBFileInfo = currentQBFileInfo
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        If lbQBFiles.SelectedIndex >= 0 Then
            ' Removal by list-box index assumes lbQBFiles lists entries in the same order as
            ' qbFileInfoList.
            qbFileInfoList.RemoveAt(lbQBFiles.SelectedIndex)
            changemode = False
            SaveSettings()
            ResetQBFilesListbox()
            ClearQBInfoFields()
            btnDelete.Enabled = False
        End If
    End Sub

    Private Sub lbQBFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbQBFiles.SelectedIndexChanged

        ' Before switching entries, the handler checks for pending changes, ignoring
        ' ValidTransferAccounts. Answering No restores the previous index with initializing set,
        ' so the nested event does nothing and the current edit stays on screen.
        If Not initializing Then
            btnQBDesktop.Text = "New"
            btnDelete.Enabled = True
            btnSaveQBFiles.Enabled = True
            Dim ignoreProperties As New List(Of String)
            ignoreProperties.Add("ValidTransferAccounts")
            If Not CompareObjects(initialQBFileInfo, currentQBFileInfo, ignoreProperties) Then
                If MessageBox.Show("Cancel current changes?", "Pending Changes", MessageBoxButtons.YesNo) = DialogResult.No Then
                    initializing = True
                    lbQBFiles.SelectedIndex = lbQBFileInfoLastIndex
                    initializing = False
                    Exit Sub
                End If
            End If

            If lbQBFiles.SelectedIndex >= 0 Then
                ' Both references point to one new instance, so they compare equal until something
                ' changes currentQBFileInfo.
                currentQBFileInfo = New AppClassHelper.QBFileInfo
                initialQBFileInfo = currentQBFileInfo
                ' Settings are reloaded from CommonDataFolder on each selection, so the entry is
                ' read as last saved and not from the in-memory list.
                appSettings = New AppClassHelper.AppSettings(My.Settings.CommonDataFolder)
                ' When the list text already equals the company name shown, ignoring case and
                ' trailing spaces, the fields already hold this entry and reloading is skipped.
                If lbQBFiles.Text.ToUpper = txtQBCompanyName.Text.Trim.ToUpper Then
                    'skip
                Else
                    Dim qbFileInfoFromFile As AppClassHelper.QBFileInfo = appSettings.GetQBFile(lbQBFiles.SelectedItem.Id)
                    ' An entry with an empty company name leaves the fields unchanged. Otherwise
                    ' the fields are filled with initializing set, so the control handlers and
                    ' this handler ignore the changes.
                    If Not String.IsNullOrEmpty(qbFileInfoFromFile.QBCompanyname) Then
                        initializing = True
                        If Not qbFileInfoFromFile.Id.HasValue Then
                            lbQBFiles.Text = ""
                        Else
                            lbQBFiles.Text = qbFileInfoFromFile.Id.ToString()
                        End If
                        txtQBCompanyName.Text = qbFileInfoFromFile.QBCompanyname
                        txtQBPathOrRealm.Text = qbFileInfoFromFile.QBPathOrRealm
                        txtQBVersion.Text = qbFileInfoFromFile.QBVersion
                        txtQBReportUser.Text = qbFileInfoFromFile.ReportingUser
                        txtQBReportPassword.Text = qbFileInfoFromFile.ReportingPassword
                        TxtAuthTicket.Text = qbFileInfoFromFile.AuthTicket
                        TxtRefreshToken.Text = qbFileInfoFromFile.RefreshToken
                        If qbFileInfoFromFile.Active = True Then
                            cbInactive.Checked = False
                        Else
                            cbInactive.Checked = True
                        End If
                        initializing = False
                    End If
                End If

                ' The index is kept so that a declined "Cancel current changes?" can restore this
                ' selection.
                lbQBFileInfoLastIndex = lbQBFiles.SelectedIndex
            Else
                btnQBDesktop.Text = "Connect QB"
                btnSaveQBFiles.Enabled = False
                btnDelete.Enabled = False
            End If
            ' Delete stays disabled whenever nothing is selected, including after the revert path
            ' above.
            If lbQBFiles.SelectedIndex < 0 Then
                btnDelete.Enabled = False
            End If
        End If
    End Sub

    Private Sub txtQBPathOrRealm_MouseHover(sender As Object, e As EventArgs) Handles txtQBPathOrRealm.MouseHover
        ' The tooltip shows the full path, which can be longer than the text box.
        ToolTip1.SetToolTip(txtQBPathOrRealm, txtQBPathOrRealm.Text)
    End Sub

    Private Sub lnkMapPayments_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkMapPayments.LinkClicked
        ' The map dialog receives this form through LoadSettings and runs modally. The link is
        ' marked visited only after the dialog closes.
        Dim paymentMap As New PaymentItemMap
        paymentMap.LoadSettings(Me)
        paymentMap.ShowDialog()
        lnkMapPayments.LinkVisited = True
    End Sub

    Private Sub lnkMapTaxes_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkMapTaxes.LinkClicked
        ' This opens the tax map dialog the same way, passing this form and marking the link after
        ' it closes.
        Dim taxMap As New TaxItemMap
        taxMap.LoadSettings(Me)
        taxMap.ShowDialog()
        lnkMapTaxes.LinkVisited = True
    End Sub

    Private Sub txtBlazeID_TextChanged(sender As Object, e As EventArgs)
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        ' The settings file name is the product name plus ".XML", placed in the folder typed by
        ' the user. An existing file there is loaded into appSettings before the save.
        strXMLAppSettingsFullFileName = CommonMethod.BuildFullFilename(txtSharedFolder.Text, My.Application.Info.ProductName + ".XML", "\")
        If File.Exists(strXMLAppSettingsFullFileName) Then
            appSettings = CommonMethod.Deserialize(Of AppClassHelper.AppSettings)(strXMLAppSettingsFullFileName)
        End If
        ' The folder is stored in My.Settings and saved before the folder setup and SaveSettings
        ' calls run, and the form closes afterward.
        My.Settings.CommonDataFolder = txtSharedFolder.Text.Trim()
        My.Settings.Save()
        EstablishFoldersAndFiles()
        SaveSettings()
        Me.Close()
    End Sub

End Class
