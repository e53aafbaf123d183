' Manages the entity section of the settings form: resetting it to a blank entity, copying control
' values into a BlazeEntity, deleting entries and catching unsaved edits. ResetEntity clears the
' controls and the QuickBooks connection, then calls SetEntityFromEntry twice to get two
' snapshots: initialEntity as the baseline and currentEntity for edits. When focus leaves the
' entity panel, panEntity_Validating compares the two snapshots, including four cross-reference
' lists. If they differ, it offers to save currentEntity into entitySettingsList, which is then
' re-sorted and bound again to lbEntity. The shared initializing flag tells change handlers to
' ignore control changes made by code.
Imports QBSDKHelperV2
Imports BlazeAPIHelper
Imports System.ComponentModel

Partial Public Class AppSettingsTree
    Inherits Form

    ''' <summary>
    ''' Returns the form to a blank "Add" state and closes any open QuickBooks connection. It ends
    ''' with initialEntity and currentEntity built from the same blank controls, so a later
    ''' comparison sees no changes until the user edits something.
    ''' </summary>
    Private Sub ResetEntity()
        ' Raised while controls are set by code, so handlers that test it, such as
        ' cbExciseInCOGS_CheckedChanged, do not write these resets into the old currentEntity.
        initializing = True
        lblQBFileStatus.ForeColor = Color.Red
        lblQBFileStatus.Text = "Closing Connection to " & System.IO.Path.GetFileName(ActiveQBFileAndPath)
        lblQBFileStatus.Refresh()
        ' The connection is closed before the file path is cleared, so the status label above can
        ' still name the file being closed.
        If Not (qbconn Is Nothing) Then
            qbconn.Close()
        End If

        qbComp = Nothing
        ActiveQBFileAndPath = ""
        lblQBFileStatus.Text = "Not Connected"
        lblQBFileStatus.Refresh()
        lnkMapPayments.Enabled = False
        lnkMapTaxes.Enabled = False
        lblEntityID.Text = ""
        txtEntityName.Text = ""
        txtShopKey.Text = ""
        IsShopKeyValid = False
        cbExciseInCOGS.Checked = False
        cbShowDiscount.Checked = False
        cbShowReturn.Checked = False
        cbRoundUp.Checked = False
        ' The dependent labels and pickers take their visibility from checkboxes that were just
        ' unchecked, so all of them end up hidden.
        lblReturnItem.Visible = cbShowReturn.Checked
        cmbReturnItem.Visible = cbShowReturn.Checked
        lblRoundUp.Visible = cbRoundUp.Checked
        cmbRoundUpItem.Visible = cbRoundUp.Checked
        cbSeparateTax.Checked = False
        cbExciseinSaleAmt.Checked = False
        cbBreakoutAdultMedical.Checked = False
        lblMedicalGroupBy.Visible = cbBreakoutAdultMedical.Checked
        lblGroupMed3rdParty.Visible = cbBreakoutAdultMedical.Checked
        cmbGroupAdultMedicalBy.Visible = cbBreakoutAdultMedical.Checked
        cmbGroupMedicalThirdParty.Visible = cbBreakoutAdultMedical.Checked
        cbDetailSalesCOGS.Checked = False

        ' Deselecting the entity makes panEntity_Validating exit early until the user picks an
        ' entry again. The last-index field is set to the same value, -1.
        lbEntity.SelectedIndex = -1
        lbEntityLastIndex = lbEntity.SelectedIndex

        cmbEntityQBFile.SelectedIndex = 0

        ' Dates go to the picker's earliest allowed value, and SetEntityFromEntry then stores that
        ' minimum date as the "last processed" value.
        dtReceiptLastProcessed.Value = dtReceiptLastProcessed.MinDate
        dtBillLastProcessed.Value = dtBillLastProcessed.MinDate
        dtBillCreditLastProcessed.Value = dtBillCreditLastProcessed.MinDate
        dtDropLastProcessed.Value = dtDropLastProcessed.MinDate
        dtInvAdjustProcessed.Value = dtInvAdjustProcessed.MinDate

        cbAlwaysUsePONo.Checked = False
        btnEntityAddUpdate.Text = "Add"
        btnEntityClear.Text = "Clear"
        btnEntityDelete.Enabled = False

        ' Each item picker goes back to its first entry only when it has items, because setting
        ' SelectedIndex to 0 on an empty ComboBox throws ArgumentOutOfRangeException.
        If cmbSalesRecCustomer.Items.Count > 0 Then
            cmbSalesRecCustomer.SelectedIndex = 0
        End If

        If cmbQBClass.Items.Count > 0 Then
            cmbQBClass.SelectedIndex = 0
        End If

        If cmbDepositToAcct.Items.Count > 0 Then
            cmbDepositToAcct.SelectedIndex = 0
        End If
        If cmbSubtotalItem.Items.Count > 0 Then
            cmbSubtotalItem.SelectedIndex = 0
        End If
        If cmbLoyaltyItem.Items.Count > 0 Then
            cmbLoyaltyItem.SelectedIndex = 0
        End If
        If cmbCardFeesItem.Items.Count > 0 Then
            cmbCardFeesItem.SelectedIndex = 0
        End If
        If cmbDeliveryFeesItem.Items.Count > 0 Then
            cmbDeliveryFeesItem.SelectedIndex = 0
        End If
        If cmbCreditItem.Items.Count > 0 Then
            cmbCreditItem.SelectedIndex = 0
        End If
        If cmbAdjustmentItem.Items.Count > 0 Then
            cmbAdjustmentItem.SelectedIndex = 0
        End If
        If cmbTotalSalesOffsetItem.Items.Count > 0 Then
            cmbTotalSalesOffsetItem.SelectedIndex = 0
        End If
        If cmbDiscountItem.Items.Count > 0 Then
            cmbDiscountItem.SelectedIndex = 0
        End If
        If cmbReturnItem.Items.Count > 0 Then
            cmbReturnItem.SelectedIndex = 0
        End If
        If cmbRoundUpItem.Items.Count > 0 Then
            cmbRoundUpItem.SelectedIndex = 0
        End If
        If cmbTipsItem.Items.Count > 0 Then
            cmbTipsItem.SelectedIndex = 0
        End If
        If cmbDeliveryDiscountItem.Items.Count > 0 Then
            cmbDeliveryDiscountItem.SelectedIndex = 0
        End If
        If cmbAdjItem.Items.Count > 0 Then
            cmbAdjItem.SelectedIndex = 0
        End If

        ' Bill, cash drop and inventory adjustment controls are touched only when those features
        ' are enabled, matching the blocks in SetEntityFromEntry that read them.
        If processingBills Then
            If cmbBillAPAccount.Items.Count > 0 Then
                cmbBillAPAccount.SelectedIndex = 0
            End If
            If cmbBillExciseCOGSAccount.Items.Count > 0 Then
                cmbBillExciseCOGSAccount.SelectedIndex = 0
            End If
            If cmbBillFeesAccount.Items.Count > 0 Then
                cmbBillFeesAccount.SelectedIndex = 0
            End If
            If cmbBillOverrideAccount.Items.Count > 0 Then
                cmbBillOverrideAccount.SelectedIndex = 0
            End If

        End If

        If processingCashDrop Then
            If cmbDropClearingAccount.Items.Count > 0 Then
                cmbDropClearingAccount.SelectedIndex = 0
            End If

            ' This Nothing lasts only until EmptyLists below replaces it with a new empty list.
            qbCashDropAccountList = Nothing

            ' Clearing the columns and the binding leaves the cross-reference grid with no rows,
            ' so SetEntityFromEntry builds an empty CashDropXref from it.
            dgvDropXref.Columns.Clear()
            dgvDropXref.DataSource = Nothing

        End If

        If processingInvAdjustment Then
            qbInvAdjustAccountList = Nothing

            dgvInvAdjustXref.Columns.Clear()
            dgvInvAdjustXref.DataSource = Nothing

        End If

        ' Drops every cached QuickBooks list loaded for the previous company file.
        EmptyLists()


        initializing = False

        ' The two calls build two separate objects, so edits recorded in currentEntity leave the
        ' initialEntity baseline unchanged.
        currentEntity = SetEntityFromEntry()
        initialEntity = SetEntityFromEntry()
        ' SetEntityFromEntry never fills the payment or tax cross-references. Setting both
        ' snapshots to empty lists makes them compare equal in panEntity_Validating: counts of 0
        ' match and the element loop never runs.
        currentEntity.PaymentItemXref = New List(Of PaymentXref)
        initialEntity.PaymentItemXref = New List(Of PaymentXref)
        currentEntity.TaxItemXref = New List(Of BlazeXref)
        initialEntity.TaxItemXref = New List(Of BlazeXref)

        ' The name is selected and focused so that typing starts a new entity by replacing the
        ' text.
        txtEntityName.SelectAll()
        txtEntityName.Focus()

    End Sub
    ''' <summary>
    ''' Each cached list is replaced with a new empty list rather than set to Nothing, so later code
    ''' can read Count or loop over them without a null check.
    ''' </summary>
    Private Sub EmptyLists()
        qbClassList = New List(Of QBSDKHelper.[Class])
        qbCustomerList = New List(Of QBSDKHelper.Customer)
        qbPaymentOffsetItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbRefundItemList = New List(Of QBSDKHelper.ItemPayment)
        qbPointsItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbSubtotalItemList = New List(Of QBSDKHelper.ItemSubtotal)
        qbSalesTaxItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbTotalSalesOffsetItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbAdjItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbTipsItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbDeliveryDiscountItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbDiscountItemList = New List(Of QBSDKHelper.ItemDiscount)
        qbReturnItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbDeliveryFeesItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbCardFeesItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbRoundUpItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        qbBillAPAccountList = New List(Of QBSDKHelper.Account)
        qbBillExciseCOGSAccountList = New List(Of QBSDKHelper.Account)
        qbBillFeesAccountList = New List(Of QBSDKHelper.Account)
        qbDropClearingAccountList = New List(Of QBSDKHelper.Account)
        qbCashDropAccountList = New List(Of QBSDKHelper.Account)
        qbInvAdjustAccountList = New List(Of QBSDKHelper.Account)
        qbAdjustmentItemList = New List(Of QBSDKHelper.ItemOtherCharge)
    End Sub
    ''' <summary>
    ''' Builds a new BlazeEntity from the current state of the entity controls. ResetEntity uses it
    ''' for both snapshots.
    ''' </summary>
    Private Function SetEntityFromEntry() As BlazeEntity
        Dim entityDtl As New BlazeEntity

        With entityDtl

            ' An empty ID label marks an entity not yet saved, and panEntity_Validating gives such
            ' an entity a new GUID when it is saved. Any other text must parse as a GUID, or
            ' Guid.Parse throws.
            If String.IsNullOrEmpty(lblEntityID.Text) Then
                .Id = Nothing
            Else
                .Id = Guid.Parse(lblEntityID.Text)
            End If
            ' Text is trimmed here and in txtShopKey_Validated, so surrounding spaces alone never
            ' count as a change.
            .EntityName = txtEntityName.Text.Trim
            .ShopKey = txtShopKey.Text.Trim
            .ShopKeyValid = IsShopKeyValid
            .ExciseInCOGS = cbExciseInCOGS.Checked
            .QBFullFileName = cmbEntityQBFile.SelectedValue
            .QBClassID = cmbQBClass.SelectedValue
            .ShowDiscount = cbShowDiscount.Checked
            .ShowReturn = cbShowReturn.Checked
            .ShowRoundUp = cbRoundUp.Checked
            .SeparateTax = cbSeparateTax.Checked
            .ExciseinSaleAmount = cbExciseinSaleAmt.Checked
            .DetailSalesCOGS = cbDetailSalesCOGS.Checked

            ' Only the date part is kept, so a time of day left in a picker cannot make two
            ' snapshots differ.
            .ReceiptLastProcessed = dtReceiptLastProcessed.Value.Date
            .BillLastProcessed = dtBillLastProcessed.Value.Date
            .BillCreditLastProcessed = dtBillCreditLastProcessed.Value.Date
            .DropLastProcessed = dtDropLastProcessed.Value.Date
            .InvAdjustLastProcessed = dtInvAdjustProcessed.Value.Date

            ' SelectedValue is Nothing when a picker has no selection. These fields then hold
            ' Nothing, unlike the three item IDs below, which fall back to "".
            .QBReceiptCustomerItemID = cmbSalesRecCustomer.SelectedValue
            .QBDepositToAccountID = cmbDepositToAcct.SelectedValue
            .QBSubtotalItemID = cmbSubtotalItem.SelectedValue
            .QBLoyaltyItemID = cmbLoyaltyItem.SelectedValue
            .QbCardFeesItemID = cmbCardFeesItem.SelectedValue
            .QbDeliveryFeesItemID = cmbDeliveryFeesItem.SelectedValue
            .QbCreditItemID = cmbCreditItem.SelectedValue
            .QbAdjustmentItemID = cmbAdjustmentItem.SelectedValue
            .QBTotalSalesOffsetItemID = cmbTotalSalesOffsetItem.SelectedValue
            .QbAdjItemID = cmbAdjItem.SelectedValue
            .QbTipsItemID = cmbTipsItem.SelectedValue
            .QbDeliveryDiscountItemID = cmbDeliveryDiscountItem.SelectedValue
            .QBInvAdjustInvAssetAccountID = cmbInvAdjustInvAssetAccount.SelectedValue
            .QBInvAdjustCOGSAccountID = cmbInvAdjustCOGSAccount.SelectedValue

            If cmbDiscountItem.SelectedIndex >= 0 Then
                .QBDiscountItemID = cmbDiscountItem.SelectedValue
            Else
                .QBDiscountItemID = ""
            End If
            If cmbReturnItem.SelectedIndex >= 0 Then
                .QBReturnItemID = cmbReturnItem.SelectedValue
            Else
                .QBReturnItemID = ""
            End If
            If cmbRoundUpItem.SelectedIndex >= 0 Then
                .QbRoundUpItemID = cmbRoundUpItem.SelectedValue
            Else
                .QbRoundUpItemID = ""
            End If
            .BreakoutAdultMedical = cbBreakoutAdultMedical.Checked

            If cmbGroupAdultMedicalBy.SelectedIndex >= 0 Then
                ' These two fields store the selected list item itself, not a bound value.
                .GroupAdultMedicalBy = cmbGroupAdultMedicalBy.SelectedItem
            Else
                .GroupAdultMedicalBy = ""
            End If
            If cmbGroupMedicalThirdParty.SelectedIndex >= 0 Then
                .GroupMedicalThirdPartyBy = cmbGroupMedicalThirdParty.SelectedItem
            Else
                .GroupMedicalThirdPartyBy = ""
            End If

            ' When bills are not processed, these fields keep the BlazeEntity defaults, and so do
            ' both snapshots.
            If processingBills Then
                .QBBillAPAccountID = cmbBillAPAccount.SelectedValue
                .QBBillExciseCOGSAccountID = cmbBillExciseCOGSAccount.SelectedValue
                .QbBillFeesAccountID = cmbBillFeesAccount.SelectedValue
                .QBBillOverrideAccountID = cmbBillOverrideAccount.SelectedValue
                .AlwaysUsePONo = cbAlwaysUsePONo.Checked
                .BillDate = cmbBillDate.SelectedItem
            End If

            If processingCashDrop Then
                .QBDropClearingAccountID = cmbDropClearingAccount.SelectedValue

                Dim list As New List(Of BlazeXref)
                ' The grid's blank new-entry row is skipped. An empty cell gives an empty value.
                For Each row As DataGridViewRow In dgvDropXref.Rows
                    If row.IsNewRow = False Then
                        Dim xref As New BlazeXref
                        xref.BlazeValue = If(row.Cells(BlazeCashDropToFromIdx).Value, "").ToString.Trim
                        xref.QBListID = If(row.Cells(qbCashDropAcctIdx).Value, "").ToString
                        list.Add(xref)
                    End If
                Next
                ' The sort is case-insensitive by Blaze value. For example, rows "safe" and "Bank"
                ' compare as "SAFE" and "BANK", so "Bank" comes first.
                If list.Count > 1 Then
                    list.Sort(Function(x, y) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
                End If
                .CashDropXref = list

            End If

            If processingInvAdjustment Then
                Dim list As New List(Of BlazeXref)
                ' Inventory adjustment reasons follow the same rules as the cash drop rows: the
                ' new-entry row is skipped, blank cells become "", and entries are sorted by
                ' upper-cased value.
                For Each row As DataGridViewRow In dgvInvAdjustXref.Rows
                    If row.IsNewRow = False Then
                        Dim xref As New BlazeXref
                        xref.BlazeValue = If(row.Cells(BlazeInvAdjustReasonIdx).Value, "").ToString.Trim
                        xref.QBListID = If(row.Cells(qbInvAdjustReasonAcctIdx).Value, "").ToString
                        list.Add(xref)
                    End If
                Next
                If list.Count > 1 Then
                    list.Sort(Function(x, y) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
                End If
                .InvAdjustXref = list

            End If

        End With

        Return entityDtl
    End Function

    ''' <summary>
    ''' Removes the selected entity, saves straight away and rebuilds the form, with no
    ''' unsaved-changes prompt.
    ''' </summary>
    Private Sub btnEntityDelete_Click(sender As Object, e As EventArgs) Handles btnEntityDelete.Click

        ' The index is valid because lbEntity is bound to a copy of entitySettingsList, so list
        ' positions match listbox positions. The button is disabled while nothing is selected.
        entitySettingsList.RemoveAt(lbEntity.SelectedIndex)
        ' Settings are saved before the listbox is rebound, and the listbox is rebound before
        ' ResetEntity clears its selection, so the deselect applies to the new binding.
        SaveSettings()
        ResetEntityListbox()
        ResetEntity()
    End Sub
    Private Sub ResetEntityListbox()
        ' Guards the rebind the same way ResetEntity guards its control resets.
        initializing = True
        ' Clearing DataSource first forces the listbox to rebind. Assigning the same list again
        ' would not show added or removed entries. A copy is bound, so no position kept for the old
        ' list outlives a removal.
        lbEntity.DataSource = Nothing
        lbEntity.DataSource = entitySettingsList.ToList()
        ' The listbox shows each entity's name, and its SelectedValue is the entity's Id.
        lbEntity.DisplayMember = "EntityName"
        lbEntity.ValueMember = "Id"
        initializing = False
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the entity panel. It checks for edits by comparing currentEntity
    ''' against the initialEntity baseline, then saves, discards or keeps the user in the panel.
    ''' </summary>
    Private Sub panEntity_Validating(sender As Object, e As CancelEventArgs) Handles panEntity.Validating
        ' With no entity selected in the listbox, there is nothing to compare and no prompt is
        ' shown.
        If lbEntity.SelectedIndex = -1 Then
            Exit Sub
        End If
        Dim bEqual As Boolean = False
        Dim sAction As String = ""
        ' The verb shown in the prompt follows the button caption, which is "Add" after
        ' ResetEntity.
        If btnEntityAddUpdate.Text = "Add" Then
            sAction = "add"
        Else
            sAction = "update"
        End If

        ' The four cross-reference lists are left out of the field-by-field comparison and checked
        ' one by one below, where element order can be ignored.
        Dim ignoreList As New List(Of String)
        ignoreList.Add("PaymentItemXref")
        ignoreList.Add("TaxItemXref")
        ignoreList.Add("CashDropXref")
        ignoreList.Add("InvAdjustXref")

        ' Each list check below runs only while the result is still equal, so the first difference
        ' found skips the rest.
        bEqual = CompareObjects(initialEntity, currentEntity, ignoreList)

        If bEqual Then
            ' A missing list counts as equal to an empty one. Nothing against a list with one
            ' entry counts as a change.
            If initialEntity.CashDropXref Is Nothing AndAlso currentEntity.CashDropXref Is Nothing Then
                'ok
            ElseIf initialEntity.CashDropXref Is Nothing Or currentEntity.CashDropXref Is Nothing Then
                If initialEntity.CashDropXref Is Nothing Then
                    If currentEntity.CashDropXref.Count > 0 Then
                        bEqual = False
                    End If
                Else
                    If initialEntity.CashDropXref.Count > 0 Then
                        bEqual = False
                    End If
                End If
            Else
                ' Both lists are sorted in place by trimmed, upper-cased Blaze value and then
                ' compared pair by pair. For example, [B, A] against [A, B] becomes [A, B] on both
                ' sides and matches. The sort also reorders the lists stored on both snapshots.
                If initialEntity.CashDropXref.Count = currentEntity.CashDropXref.Count Then

                    initialEntity.CashDropXref.Sort(Function(x, y) x.BlazeValue.Trim.ToUpper.CompareTo(y.BlazeValue.Trim.ToUpper))
                    currentEntity.CashDropXref.Sort(Function(x, y) x.BlazeValue.Trim.ToUpper.CompareTo(y.BlazeValue.Trim.ToUpper))
                    For i = 0 To initialEntity.CashDropXref.Count - 1
                        bEqual = CompareObjects(initialEntity.CashDropXref(i), currentEntity.CashDropXref(i), Nothing)
                        If Not bEqual Then
                            Exit For
                        End If
                    Next

                Else
                    bEqual = False
                End If

            End If
        End If

        ' Inventory adjustment cross-references follow the same null, count and sorted pairwise
        ' rules as the cash drop lists.
        If bEqual Then
            If initialEntity.InvAdjustXref Is Nothing AndAlso currentEntity.InvAdjustXref Is Nothing Then
                'ok
            ElseIf initialEntity.InvAdjustXref Is Nothing Or currentEntity.InvAdjustXref Is Nothing Then
                If initialEntity.InvAdjustXref Is Nothing Then
                    If currentEntity.InvAdjustXref.Count > 0 Then
                        bEqual = False
                    End If
                Else
                    If initialEntity.InvAdjustXref.Count > 0 Then
                        bEqual = False
                    End If
                End If
            Else
                If initialEntity.InvAdjustXref.Count = currentEntity.InvAdjustXref.Count Then

                    initialEntity.InvAdjustXref.Sort(Function(x, y) x.BlazeValue.Trim.ToUpper.CompareTo(y.BlazeValue.Trim.ToUpper))
                    currentEntity.InvAdjustXref.Sort(Function(x, y) x.BlazeValue.Trim.ToUpper.CompareTo(y.BlazeValue.Trim.ToUpper))
                    For i = 0 To initialEntity.InvAdjustXref.Count - 1
                        bEqual = CompareObjects(initialEntity.InvAdjustXref(i), currentEntity.InvAdjustXref(i), Nothing)
                        If Not bEqual Then
                            Exit For
                        End If
                    Next

                Else
                    bEqual = False
                End If

            End If
        End If

        ' Payment cross-references use the same rules, and ResetEntity starts them as empty lists
        ' on both snapshots.
        If bEqual Then
            If initialEntity.PaymentItemXref Is Nothing AndAlso currentEntity.PaymentItemXref Is Nothing Then
                'ok
            ElseIf initialEntity.PaymentItemXref Is Nothing Or currentEntity.PaymentItemXref Is Nothing Then
                If initialEntity.PaymentItemXref Is Nothing Then
                    If currentEntity.PaymentItemXref.Count > 0 Then
                        bEqual = False
                    End If
                Else
                    If initialEntity.PaymentItemXref.Count > 0 Then
                        bEqual = False
                    End If
                End If
            Else
                If initialEntity.PaymentItemXref.Count = currentEntity.PaymentItemXref.Count Then

                    initialEntity.PaymentItemXref.Sort(Function(x, y) x.BlazeValue.Trim.ToUpper.CompareTo(y.BlazeValue.Trim.ToUpper))
                    currentEntity.PaymentItemXref.Sort(Function(x, y) x.BlazeValue.Trim.ToUpper.CompareTo(y.BlazeValue.Trim.ToUpper))
                    For i = 0 To initialEntity.PaymentItemXref.Count - 1
                        bEqual = CompareObjects(initialEntity.PaymentItemXref(i), currentEntity.PaymentItemXref(i), Nothing)
                        If Not bEqual Then
                            Exit For
                        End If
                    Next

                Else
                    bEqual = False
                End If

            End If
        End If
        ' Tax cross-references use the same rules.
        If bEqual Then
            If initialEntity.TaxItemXref Is Nothing AndAlso currentEntity.TaxItemXref Is Nothing Then
                'ok
            ElseIf initialEntity.TaxItemXref Is Nothing Or currentEntity.TaxItemXref Is Nothing Then
                If initialEntity.TaxItemXref Is Nothing Then
                    If currentEntity.TaxItemXref.Count > 0 Then
                        bEqual = False
                    End If
                Else
                    If initialEntity.TaxItemXref.Count > 0 Then
                        bEqual = False
                    End If
                End If
            Else
                If initialEntity.TaxItemXref.Count = currentEntity.TaxItemXref.Count Then

                    initialEntity.TaxItemXref.Sort(Function(x, y) x.BlazeValue.Trim.ToUpper.CompareTo(y.BlazeValue.Trim.ToUpper))
                    currentEntity.TaxItemXref.Sort(Function(x, y) x.BlazeValue.Trim.ToUpper.CompareTo(y.BlazeValue.Trim.ToUpper))
                    For i = 0 To initialEntity.TaxItemXref.Count - 1
                        bEqual = CompareObjects(initialEntity.TaxItemXref(i), currentEntity.TaxItemXref(i), Nothing)
                        If Not bEqual Then
                            Exit For
                        End If
                    Next

                Else
                    bEqual = False
                End If

            End If
        End If


        If Not (bEqual) Then
            If MessageBox.Show("Entity changes have been made. Do you want to " & sAction & "  the changes?", "Unsaved changes", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                ' An empty message from ValidateSettings means the entity passed every check.
                Dim validateMessage As String = ValidateSettings("Entity")
                If String.IsNullOrEmpty(validateMessage) Then
                    ' In update mode the old entry is removed at the listbox's selected position
                    ' before the edited copy is added, so the entity is not listed twice.
                    If btnEntityAddUpdate.Text = "Update" Then
                        entitySettingsList.RemoveAt(lbEntity.SelectedIndex)
                    End If


                    ' A new entity, or one whose Id is the empty GUID, gets a fresh GUID before it
                    ' joins the list.
                    If currentEntity.Id Is Nothing OrElse
                        currentEntity.Id = Guid.Empty Then
                        currentEntity.Id = Guid.NewGuid()
                    End If
                    entitySettingsList.Add(currentEntity)
                    ' The list is kept in name order, and the rebind that follows shows it in that
                    ' order.
                    entitySettingsList.Sort(Function(x, y) x.EntityName.CompareTo(y.EntityName))
                    ResetEntityListbox()
                    ResetEntity()
                Else
                    MessageBox.Show("Please correct the following validation issues:" & vbLf & vbLf &
                                        validateMessage)
                    ' Cancelling keeps focus inside the panel so the user can correct the fields
                    ' the message lists.
                    e.Cancel = True
                End If
            Else
                ' Answering No throws the edits away by rebuilding a blank form.
                ResetEntity()
            End If

        End If
    End Sub

    ''' <summary>
    ''' The shop key is copied into currentEntity once the textbox passes validation. It is trimmed
    ''' the same way as in SetEntityFromEntry, so the two snapshots compare like with like.
    ''' </summary>
    Private Sub txtShopKey_Validated(sender As Object, e As EventArgs) Handles txtShopKey.Validated
        currentEntity.ShopKey = txtShopKey.Text.Trim
    End Sub

    ''' <summary>
    ''' Code-driven changes are ignored. Otherwise ResetEntity unchecking this box would write into
    ''' the old currentEntity before the new snapshot is built.
    ''' </summary>
    Private Sub cbExciseInCOGS_CheckedChanged(sender As Object, e As EventArgs) Handles cbExciseInCOGS.CheckedChanged
        If Not initializing Then
            currentEntity.ExciseInCOGS = cbExciseInCOGS.Checked
        End If
    End Sub

End Class
