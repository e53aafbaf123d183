' Event handlers for the entity part of the settings form: picking an entity in the list box loads
' its stored settings into the form's controls, and the name box and buttons add, update or clear
' an entity. Selecting an entity whose QB company file differs from the open one closes the
' current connection and reopens through UpdateQBControls, so QB-dependent selections are applied
' only once a company file is open. The handlers share the initializing flag, which tells them to
' ignore control changes made by code, along with lbEntityLastIndex, currentEntity, initialEntity
' and entitySettingsList. Add or Update validates, replaces the entry in entitySettingsList,
' re-sorts it, rebuilds the list box, resets the form and saves.
Imports AppClassHelper
Imports APIHelper
Imports BlazeAPIHelper
Imports QBSDKHelperV2
Imports System.IO
Imports System.Net.Mail
Imports ApplicationUpdater

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    ' This Class (Form) deals with the displaying, updating and validating the Blaze.to.QBD application settings.

#Region "BlazeEntity"

    ''' <summary>
    ''' Loads the selected entity into the form, unless the user cancels leaving a new, unsaved
    ''' entity. While initializing is True the whole body is skipped, so selection changes made by
    ''' code do nothing here.
    ''' </summary>
    Private Sub lbEntity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbEntity.SelectedIndexChanged
        ' NOTE:  This event is for changing from one Entity to another on the list box ('lbEntity' control).

        If initializing = False Then

            ' An enabled button reading "Add" means a new entity is being typed. On Cancel, the
            ' previous index is restored with initializing set, so the re-entered handler returns
            ' at once and the typed values stay.
            If btnEntityAddUpdate.Enabled = True And btnEntityAddUpdate.Text = "Add" Then
                If MessageBox.Show("Current changes will be lost.", "Lost Data", MessageBoxButtons.OKCancel) = System.Windows.Forms.DialogResult.Cancel Then
                    initializing = True
                    Me.lbEntity.SelectedIndex = lbEntityLastIndex
                    initializing = False
                    Exit Sub
                End If
            End If

            ' Runs before the same-index test, so it happens on every user-driven selection
            ' change, even one that ends on the same index.
            EmptyLists()

            ' exit this event if the index is the same (which indicates that there was never a change)
            If lbEntityLastIndex = lbEntity.SelectedIndex Then
                ' Leaves lbEntityLastIndex and btnEntityDelete unchanged, because the selection
                ' did not really move.
                Exit Sub
            End If

            ' Only load the entity if the name has changed
            If lbEntity.Text.ToUpper <> txtEntityName.Text.Trim.ToUpper Then

                ' The comparison above ignores case and the text box's surrounding spaces: list
                ' text "North Shop" against typed " north shop " is equal, so nothing reloads.
                Me.txtEntityName.Text = lbEntity.Text

                ' Find the single 'BlazeEntity' in the 'List' for the currently selected entity Record.
                Dim blazeQuery = From x In Me.entitySettingsList
                                 Where x.EntityName = lbEntity.Text

                ' blazeQuery is a deferred LINQ query, so Count and each Single call enumerate
                ' entitySettingsList again. If no entity or more than one entity has this name,
                ' none of the loading below runs.
                If blazeQuery.Count = 1 Then ' Only update what is available to the form.

                    ' Suppresses the other control handlers while values are pushed into controls,
                    ' so loading does not count as user edits.
                    initializing = True

                    ' Id is nullable, so an entity without one shows an empty label.
                    If blazeQuery.Single.Id Is Nothing Then
                        lblEntityID.Text = ""
                    Else
                        lblEntityID.Text = blazeQuery.Single.Id.ToString
                    End If

                    ' An empty shop key is treated as invalid whatever flag is stored, and this
                    ' flag later decides whether the mapping links are enabled.
                    If String.IsNullOrEmpty(blazeQuery.Single.ShopKey) Then
                        Me.txtShopKey.Text = ""
                        Me.IsShopKeyValid = False
                    Else
                        Me.txtShopKey.Text = blazeQuery.Single.ShopKey
                        Me.IsShopKeyValid = blazeQuery.Single.ShopKeyValid
                    End If

                    ' Nullable settings with no stored value show as unchecked, and the same
                    ' pattern repeats for the check boxes below.
                    If blazeQuery.Single.ExciseInCOGS Is Nothing Then
                        Me.cbExciseInCOGS.Checked = False
                    Else
                        Me.cbExciseInCOGS.Checked = blazeQuery.Single.ExciseInCOGS
                    End If

                    If Not blazeQuery.Single.QBFullFileName Is Nothing Then
                        ' Selects by the combo's value member, so the stored full file name must
                        ' match a value in its list.
                        Me.cmbEntityQBFile.SelectedValue = blazeQuery.Single.QBFullFileName
                    Else
                        Me.cmbEntityQBFile.SelectedIndex = 0
                    End If

                    ' An unset date falls back to the picker's MinDate, keeping the value inside
                    ' the range a DateTimePicker accepts.
                    If blazeQuery.Single.ReceiptLastProcessed = Nothing Then
                        Me.dtReceiptLastProcessed.Value = Me.dtReceiptLastProcessed.MinDate
                    Else
                        Me.dtReceiptLastProcessed.Value = blazeQuery.Single.ReceiptLastProcessed
                    End If

                    ' Bill dates and the PO option are loaded only when bill processing is turned
                    ' on.
                    If processingBills Then

                        If blazeQuery.Single.BillLastProcessed = Nothing Then
                            Me.dtBillLastProcessed.Value = Me.dtBillLastProcessed.MinDate
                        Else
                            Me.dtBillLastProcessed.Value = blazeQuery.Single.BillLastProcessed
                        End If

                        If blazeQuery.Single.BillCreditLastProcessed = Nothing Then
                            Me.dtBillCreditLastProcessed.Value = Me.dtBillCreditLastProcessed.MinDate
                        Else
                            Me.dtBillCreditLastProcessed.Value = blazeQuery.Single.BillCreditLastProcessed
                        End If

                        ' This check box is set again below, from the same stored value, once a
                        ' company file is open.
                        If blazeQuery.Single.AlwaysUsePONo Is Nothing Then
                            Me.cbAlwaysUsePONo.Checked = False
                        Else
                            Me.cbAlwaysUsePONo.Checked = blazeQuery.Single.AlwaysUsePONo
                        End If

                    End If

                    If blazeQuery.Single.InvAdjustLastProcessed = Nothing Then
                        Me.dtInvAdjustProcessed.Value = Me.dtInvAdjustProcessed.MinDate
                    Else
                        Me.dtInvAdjustProcessed.Value = blazeQuery.Single.InvAdjustLastProcessed
                    End If


                    If blazeQuery.Single.ShowDiscount Is Nothing Then
                        Me.cbShowDiscount.Checked = False
                    Else
                        Me.cbShowDiscount.Checked = blazeQuery.Single.ShowDiscount
                    End If

                    If blazeQuery.Single.ShowReturn Is Nothing Then
                        Me.cbShowReturn.Checked = False
                    Else
                        Me.cbShowReturn.Checked = blazeQuery.Single.ShowReturn
                    End If
                    ' The return item controls are shown only while returns are enabled, and the
                    ' round-up and adult/medical controls below follow the same rule.
                    lblReturnItem.Visible = Me.cbShowReturn.Checked
                    cmbReturnItem.Visible = Me.cbShowReturn.Checked

                    If blazeQuery.Single.ShowRoundUp Is Nothing Then
                        Me.cbRoundUp.Checked = False
                    Else
                        Me.cbRoundUp.Checked = blazeQuery.Single.ShowRoundUp
                    End If
                    lblRoundUp.Visible = Me.cbRoundUp.Checked
                    cmbRoundUpItem.Visible = Me.cbRoundUp.Checked

                    If blazeQuery.Single.SeparateTax Is Nothing Then
                        Me.cbSeparateTax.Checked = False
                    Else
                        Me.cbSeparateTax.Checked = blazeQuery.Single.SeparateTax
                    End If

                    If blazeQuery.Single.ExciseinSaleAmount Is Nothing Then
                        Me.cbExciseinSaleAmt.Checked = False
                    Else
                        Me.cbExciseinSaleAmt.Checked = blazeQuery.Single.ExciseinSaleAmount
                    End If

                    If blazeQuery.Single.DetailSalesCOGS Is Nothing Then
                        Me.cbDetailSalesCOGS.Checked = False
                    Else
                        Me.cbDetailSalesCOGS.Checked = blazeQuery.Single.DetailSalesCOGS
                    End If

                    If processingCashDrop Then
                        If blazeQuery.Single.DropLastProcessed = Nothing Then
                            Me.dtDropLastProcessed.Value = Me.dtDropLastProcessed.MinDate
                        Else
                            Me.dtDropLastProcessed.Value = blazeQuery.Single.DropLastProcessed
                        End If
                    End If

                    If blazeQuery.Single.BreakoutAdultMedical Is Nothing Then
                        Me.cbBreakoutAdultMedical.Checked = False
                    Else
                        Me.cbBreakoutAdultMedical.Checked = blazeQuery.Single.BreakoutAdultMedical
                    End If
                    cmbGroupAdultMedicalBy.Visible = Me.cbBreakoutAdultMedical.Checked
                    cmbGroupMedicalThirdParty.Visible = Me.cbBreakoutAdultMedical.Checked

                    ' On the first selection ActiveQBFileAndPath is empty, so no connection is
                    ' closed. A later entity using another file closes the old connection and
                    ' clears qbComp before any reconnect.
                    If blazeQuery.Single.QBFullFileName <> ActiveQBFileAndPath Then

                        If Not String.IsNullOrEmpty(ActiveQBFileAndPath) Then
                            lblQBFileStatus.ForeColor = Color.Red
                            ' Refresh forces the label to repaint right away, because the close
                            ' call that follows blocks the UI thread.
                            lblQBFileStatus.Text = "Closing Connection to " + Path.GetFileName(ActiveQBFileAndPath)
                            lblQBFileStatus.Refresh()
                            If Not qbconn Is Nothing Then
                                qbconn.Close()
                            End If
                            ' re-set all drop downs to empty if not the first time selecting a different Entity.
                            qbComp = Nothing
                            ActiveQBFileAndPath = ""
                            lblQBFileStatus.Text = "Not Connected"
                            lblQBFileStatus.Refresh()
                        End If

                    End If

                    ' After UpdateQBControls, the active file name is read back from the
                    ' connection. If it is empty, no file is open and every QB combo and grid
                    ' selection in the block below is skipped.
                    UpdateQBControls()
                    ActiveQBFileAndPath = qbconn.CurrentQBCompanyFileName

                    If Not String.IsNullOrEmpty(ActiveQBFileAndPath) Then

                        ' Each combo is set only when an ID is stored. Otherwise it keeps whatever
                        ' selection it already has.
                        If Not blazeQuery.Single.QBClassID Is Nothing Then Me.cmbQBClass.SelectedValue = blazeQuery.Single.QBClassID
                        If Not blazeQuery.Single.QBReceiptCustomerItemID Is Nothing Then cmbSalesRecCustomer.SelectedValue = blazeQuery.Single.QBReceiptCustomerItemID
                        If Not blazeQuery.Single.QBDepositToAccountID Is Nothing Then cmbDepositToAcct.SelectedValue = blazeQuery.Single.QBDepositToAccountID
                        If Not blazeQuery.Single.QBSubtotalItemID Is Nothing Then cmbSubtotalItem.SelectedValue = blazeQuery.Single.QBSubtotalItemID
                        If Not blazeQuery.Single.QBLoyaltyItemID Is Nothing Then cmbLoyaltyItem.SelectedValue = blazeQuery.Single.QBLoyaltyItemID

                        If Not blazeQuery.Single.QbCardFeesItemID Is Nothing Then cmbCardFeesItem.SelectedValue = blazeQuery.Single.QbCardFeesItemID
                        If Not blazeQuery.Single.QbDeliveryFeesItemID Is Nothing Then cmbDeliveryFeesItem.SelectedValue = blazeQuery.Single.QbDeliveryFeesItemID

                        If Not blazeQuery.Single.QbCreditItemID Is Nothing Then cmbCreditItem.SelectedValue = blazeQuery.Single.QbCreditItemID
                        If Not blazeQuery.Single.QbAdjustmentItemID Is Nothing Then cmbAdjustmentItem.SelectedValue = blazeQuery.Single.QbAdjustmentItemID
                        If Not blazeQuery.Single.QBTotalSalesOffsetItemID Is Nothing Then cmbTotalSalesOffsetItem.SelectedValue = blazeQuery.Single.QBTotalSalesOffsetItemID
                        If Not blazeQuery.Single.QbAdjItemID Is Nothing Then cmbAdjItem.SelectedValue = blazeQuery.Single.QbAdjItemID
                        If Not blazeQuery.Single.QbTipsItemID Is Nothing Then cmbTipsItem.SelectedValue = blazeQuery.Single.QbTipsItemID
                        If Not blazeQuery.Single.QbDeliveryDiscountItemID Is Nothing Then cmbDeliveryDiscountItem.SelectedValue = blazeQuery.Single.QbDeliveryDiscountItemID
                        If Not blazeQuery.Single.QBInvAdjustInvAssetAccountID Is Nothing Then cmbInvAdjustInvAssetAccount.SelectedValue = blazeQuery.Single.QBInvAdjustInvAssetAccountID
                        If Not blazeQuery.Single.QBInvAdjustCOGSAccountID Is Nothing Then cmbInvAdjustCOGSAccount.SelectedValue = blazeQuery.Single.QBInvAdjustCOGSAccountID

                        ' Discount, return and round-up items are restored only when their feature
                        ' flag is also on, which matches the visibility rules set above.
                        If Not blazeQuery.Single.QBDiscountItemID Is Nothing AndAlso blazeQuery.Single.ShowDiscount Then cmbDiscountItem.SelectedValue = blazeQuery.Single.QBDiscountItemID
                        If Not blazeQuery.Single.QBReturnItemID Is Nothing AndAlso blazeQuery.Single.ShowReturn Then cmbReturnItem.SelectedValue = blazeQuery.Single.QBReturnItemID

                        If Not blazeQuery.Single.QbRoundUpItemID Is Nothing AndAlso blazeQuery.Single.ShowRoundUp Then cmbRoundUpItem.SelectedValue = blazeQuery.Single.QbRoundUpItemID
                        ' These combos are matched by SelectedItem rather than SelectedValue, so
                        ' the stored text must equal an item in the list.
                        If Not blazeQuery.Single.GroupAdultMedicalBy Is Nothing AndAlso blazeQuery.Single.BreakoutAdultMedical Then cmbGroupAdultMedicalBy.SelectedItem = blazeQuery.Single.GroupAdultMedicalBy
                        If Not blazeQuery.Single.GroupMedicalThirdPartyBy Is Nothing AndAlso blazeQuery.Single.BreakoutAdultMedical Then cmbGroupMedicalThirdParty.SelectedItem = blazeQuery.Single.GroupMedicalThirdPartyBy
                        If processingBills Then
                            If Not blazeQuery.Single.QBBillAPAccountID Is Nothing Then cmbBillAPAccount.SelectedValue = blazeQuery.Single.QBBillAPAccountID
                            If Not blazeQuery.Single.QBBillExciseCOGSAccountID Is Nothing Then cmbBillExciseCOGSAccount.SelectedValue = blazeQuery.Single.QBBillExciseCOGSAccountID
                            If Not blazeQuery.Single.QbBillFeesAccountID Is Nothing Then Me.cmbBillFeesAccount.SelectedValue = blazeQuery.Single.QbBillFeesAccountID
                            If Not blazeQuery.Single.QBBillOverrideAccountID Is Nothing Then
                                cmbBillOverrideAccount.SelectedValue = blazeQuery.Single.QBBillOverrideAccountID
                            End If

                            If blazeQuery.Single.AlwaysUsePONo Is Nothing Then
                                cbAlwaysUsePONo.Checked = False
                            Else
                                Me.cbAlwaysUsePONo.Checked = blazeQuery.Single.AlwaysUsePONo
                            End If

                            ' The bill date option is also matched by item text.
                            If Not blazeQuery.Single.BillDate Is Nothing Then
                                cmbBillDate.SelectedItem = blazeQuery.Single.BillDate
                            End If
                        End If

                        If processingCashDrop Then
                            If Not blazeQuery.Single.QBDropClearingAccountID Is Nothing Then cmbDropClearingAccount.SelectedValue = blazeQuery.Single.QBDropClearingAccountID

                            ' Keeps grid events from reacting while rows are added below.
                            Me.initializing = True
                            If Not blazeQuery.Single.CashDropXref Is Nothing AndAlso blazeQuery.Single.CashDropXref.Count > 0 Then
                                For Each xref In blazeQuery.Single.CashDropXref
                                    ' Rows.Add returns the index of the new row, and that index is
                                    ' used to fill its cells.
                                    Dim addedRowIdx As Integer = Me.dgvDropXref.Rows.Add
                                    Me.dgvDropXref.Rows(addedRowIdx).Cells(BlazeCashDropToFromIdx).Value = xref.BlazeValue

                                    If String.IsNullOrEmpty(xref.QBListID) Then
                                        Me.dgvDropXref.Rows(addedRowIdx).Cells(qbCashDropAcctIdx).Value = ""
                                    Else
                                        ' Accepts the stored account only if exactly one account
                                        ' in the current file's list has that ListID. For example,
                                        ' an ID that does not exist in the newly opened file
                                        ' leaves the cell blank instead of showing an unknown
                                        ' value.
                                        Dim matchingAccounts = From x In Me.qbCashDropAccountList
                                                               Where x.ListID = xref.QBListID

                                        If matchingAccounts.Count = 1 Then
                                            Me.dgvDropXref.Rows(addedRowIdx).Cells(qbCashDropAcctIdx).Value = matchingAccounts.Single.ListID
                                        Else
                                            Me.dgvDropXref.Rows(addedRowIdx).Cells(qbCashDropAcctIdx).Value = ""
                                        End If

                                    End If

                                Next
                            Else
                                ' Blank out the QB account column of the Drop xref as there are NO rows to check or process.
                                Me.dgvDropXref.Rows(0).Cells(qbCashDropAcctIdx).Value = ""
                            End If
                        End If

                        If processingInvAdjustment Then
                            If Not blazeQuery.Single.InvAdjustXref Is Nothing AndAlso blazeQuery.Single.InvAdjustXref.Count > 0 Then
                                For Each xref In blazeQuery.Single.InvAdjustXref

                                    ' Each stored adjustment reason gets its own row, and its
                                    ' account is checked against qbInvAdjustAccountList in the
                                    ' same way as the cash drop rows.
                                    Dim addedRowIdx As Integer = Me.dgvInvAdjustXref.Rows.Add
                                    Me.dgvInvAdjustXref.Rows(addedRowIdx).Cells(BlazeInvAdjustReasonIdx).Value = xref.BlazeValue

                                    If String.IsNullOrEmpty(xref.QBListID) Then
                                        Me.dgvInvAdjustXref.Rows(addedRowIdx).Cells(qbInvAdjustReasonAcctIdx).Value = ""
                                    Else
                                        Dim matchingAccounts = From x In Me.qbInvAdjustAccountList
                                                               Where x.ListID = xref.QBListID

                                        If matchingAccounts.Count = 1 Then
                                            Me.dgvInvAdjustXref.Rows(addedRowIdx).Cells(qbInvAdjustReasonAcctIdx).Value = matchingAccounts.Single.ListID
                                        Else
                                            Me.dgvInvAdjustXref.Rows(addedRowIdx).Cells(qbInvAdjustReasonAcctIdx).Value = ""
                                        End If

                                    End If

                                Next
                            Else
                                ' The first row's account cell is blanked when no adjustment
                                ' cross-references are stored.
                                Me.dgvInvAdjustXref.Rows(0).Cells(qbInvAdjustReasonAcctIdx).Value = ""
                            End If
                        End If

                        Me.initializing = False

                    End If

                    Me.initializing = False

                    ' btnEntityAddUpdate_Click reads this text to decide whether to remove the old
                    ' list entry before adding the edited one.
                    btnEntityAddUpdate.Text = "Update"
                    btnEntityClear.Text = "Reset"

                    ' Get current values on the form to create the current Entity
                    currentEntity = SetEntityFromEntry()
                    ' Save off an initial version of the selected entity for later comparison (if changes take place).
                    initialEntity = SetEntityFromEntry()

                    ' Deep Clone the 'BlazeXrefs' for use in saving to a new entity.
                    Dim ls_PaymentXref As New List(Of PaymentXref)
                    ' Copies each payment cross-reference into new objects, so edits made on the
                    ' form do not touch the entity stored in entitySettingsList until it is saved.
                    If Not blazeQuery.Single.PaymentItemXref Is Nothing Then
                        For Each stored In blazeQuery.Single.PaymentItemXref
                            Dim copy As New PaymentXref
                            copy.BlazeValue = stored.BlazeValue
                            copy.QBPaymentItemListID = stored.QBPaymentItemListID
                            copy.QBPaymentOffsetListID = stored.QBPaymentOffsetListID
                            copy.QbRefundItemListID = stored.QbRefundItemListID
                            ls_PaymentXref.Add(copy)
                        Next
                    End If
                    ' currentEntity and initialEntity are given the same copied list, so a change
                    ' made through either one is seen by both.
                    currentEntity.PaymentItemXref = ls_PaymentXref
                    initialEntity.PaymentItemXref = ls_PaymentXref

                    ' Deep Clone the 'BlazeXrefs' for use in saving to a new entity.
                    Dim ls_ProductXref As New List(Of ProductXref)
                    ' Product cross-references are copied the same way, field by field.
                    If Not blazeQuery.Single.ProductXref Is Nothing Then
                        For Each stored In blazeQuery.Single.ProductXref
                            Dim copy As New ProductXref
                            copy.BlazeValue = stored.BlazeValue
                            copy.QbInventoryAssetListID = stored.QbInventoryAssetListID
                            copy.QbCostOfGoodsSoldListID = stored.QbCostOfGoodsSoldListID
                            ls_ProductXref.Add(copy)
                        Next
                    End If
                    currentEntity.ProductXref = ls_ProductXref
                    initialEntity.ProductXref = ls_ProductXref

                    ' Deep Clone the 'TaxItemXrefs' for use in updating the entity.
                    Dim ls_TaxXref As New List(Of BlazeXref)
                    ' Tax cross-references are copied the same way, including their Include flag.
                    If Not blazeQuery.Single.TaxItemXref Is Nothing Then
                        For Each stored In blazeQuery.Single.TaxItemXref
                            Dim copy As New BlazeXref
                            copy.Include = stored.Include
                            copy.BlazeValue = stored.BlazeValue
                            copy.QBListID = stored.QBListID
                            ls_TaxXref.Add(copy)
                        Next
                    End If
                    currentEntity.TaxItemXref = ls_TaxXref
                    initialEntity.TaxItemXref = ls_TaxXref
                End If

                ' The mapping links need a valid shop key. If no single entity matched,
                ' IsShopKeyValid keeps its earlier value.
                If IsShopKeyValid Then
                    lnkMapPayments.Enabled = True
                    lnkMapTaxes.Enabled = True
                    lnkMapProducts.Enabled = True
                Else
                    lnkMapPayments.Enabled = False
                    lnkMapTaxes.Enabled = False
                    lnkMapProducts.Enabled = False
                End If

                ' Clears the visited state, so each newly loaded entity shows its mapping links as
                ' not yet opened.
                Me.lnkMapPayments.LinkVisited = False
                Me.lnkMapTaxes.LinkVisited = False
                Me.lnkMapProducts.LinkVisited = False

            End If

            ' Records the index for the next change test and for restoring the selection on
            ' Cancel. Delete becomes available once an entity has been selected.
            lbEntityLastIndex = lbEntity.SelectedIndex
            btnEntityDelete.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Keeps the add/update button enabled only while there is a name. Its caption depends on
    ''' whether an existing list entry is selected.
    ''' </summary>
    Private Sub txtEntityName_TextChanged(sender As Object, e As EventArgs) Handles txtEntityName.TextChanged

        If String.IsNullOrEmpty(txtEntityName.Text) Then
            Me.btnEntityAddUpdate.Enabled = False
        Else
            Me.btnEntityAddUpdate.Enabled = True
        End If

        If Me.lbEntity.SelectedIndex < 0 Then
            btnEntityAddUpdate.Text = "Add"
            btnEntityClear.Text = "Clear"
        Else
            btnEntityAddUpdate.Text = "Update"
            btnEntityClear.Text = "Reset"
        End If

        If Not Me.initializing Then
            ' Edits typed by the user are stored trimmed in currentEntity. Changes made by code
            ' while initializing is set are ignored.
            currentEntity.EntityName = Me.txtEntityName.Text.Trim
        End If

    End Sub

    ''' <summary>
    ''' When focus leaves the name box, the number of saved entities is checked against the license
    ''' limit.
    ''' </summary>
    Private Sub txtEntityName_Leave(sender As Object, e As EventArgs) Handles txtEntityName.Leave

        If Me.txtEntityName.Text = "" Then
            Me.btnEntityAddUpdate.Enabled = False
        Else
            ' Example: with maxDatabaseLicense at 3 and 3 saved entities, leaving a non-empty name
            ' shows the message, disables the button and resets the form.
            If appSettings.BlazeEntitySettings.Count < maxDatabaseLicense Then
                btnEntityAddUpdate.Enabled = True
            Else
                MessageBox.Show("Add not allowed, you have reached the maximum number of Entities.  Contact Contoso Support to add additional Licensing. ")
                btnEntityAddUpdate.Enabled = False
                ResetEntity()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves the edited entity into entitySettingsList after validation, or lists the validation
    ''' problems.
    ''' </summary>
    Private Sub btnEntityAddUpdate_Click(sender As Object, e As EventArgs) Handles btnEntityAddUpdate.Click

        ' An empty or null result from ValidateSettings means the entity passed validation.
        Dim ErrMsg As String = ValidateSettings("Entity")

        If String.IsNullOrEmpty(ErrMsg) Then

            If btnEntityAddUpdate.Text = "Update" Then
                ' Removing by the list box index assumes the list box is in the same order as
                ' entitySettingsList. The sort and ResetEntityListbox below keep the two aligned.
                entitySettingsList.RemoveAt(lbEntity.SelectedIndex)
            End If

            ' A new entity, or one whose Id is missing or empty, gets a fresh Guid before it is
            ' stored.
            If currentEntity.Id Is Nothing OrElse currentEntity.Id = Guid.Empty Then
                currentEntity.Id = Guid.NewGuid
            End If

            entitySettingsList.Add(currentEntity)
            ' 'Sort' Aplhabetically by name
            entitySettingsList.Sort(Function(x, y) x.EntityName.CompareTo(y.EntityName))

            ' The list box is rebuilt from the sorted list first, then the form is reset, then the
            ' settings are saved.
            ResetEntityListbox()
            ResetEntity()
            SaveSettings()

        Else

            ' Lists the validation problems below a blank line.
            MessageBox.Show($"Please correct the following validation issues:{vbLf}{vbLf}{ErrMsg}")

        End If

    End Sub

    ''' <summary>
    ''' "Clear" for a new entity and "Reset" for an existing one both just call ResetEntity.
    ''' </summary>
    Private Sub btnEntityClear_Click(sender As Object, e As EventArgs) Handles btnEntityClear.Click

        ResetEntity()

    End Sub

#End Region

End Class
