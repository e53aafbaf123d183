' Event handlers for the entity-options page of the settings form copy each control's state into
' currentEntity, the settings object for the entity being edited. Most of them skip that write
' while the shared initializing flag is set, so filling controls from saved settings does not
' write values back. The API test switches the three mapping links on or off and records whether
' the shop key is valid. Owner-drawn combo boxes show the text of each item as a tooltip while it
' is drawn and hide it when the list closes.
Imports QBHelper
Imports System.Deployment.Application
Imports QBFC13Lib
Imports BlazeAPIHelper
Imports ApplicationUpdater

Imports AppClassHelper
Imports QBSDKHelperV2

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

#Region "API Test"
    Private Sub btnAPITest_Click(sender As System.Object, e As System.EventArgs) Handles btnAPITest.Click

        ' result starts as False, so if TestConnection throws, the error is shown and the Else
        ' branch below still disables the links.
        Dim result As Boolean
        Try
            result = BlazeAPI.TestConnection("YOUR_API_KEY", txtShopKey.Text)

        Catch ex As Exception
            MessageBox.Show("API Connection Failed " + vbLf + vbLf + ex.Message)
        End Try

        ' Success enables all three mapping links and sets both the form's IsShopKeyValid flag and
        ' the entity's ShopKeyValid; failure or an exception clears all five.
        If result = True Then
            MessageBox.Show("API Connection Successful")
            lnkMapPayments.Enabled = True
            lnkMapTaxes.Enabled = True
            lnkMapProducts.Enabled = True
            IsShopKeyValid = True
            currentEntity.ShopKeyValid = True
        Else
            IsShopKeyValid = False
            lnkMapPayments.Enabled = False
            lnkMapTaxes.Enabled = False
            lnkMapProducts.Enabled = False
            currentEntity.ShopKeyValid = False
        End If
    End Sub

#End Region

    Private Sub cbBreakoutAdultMedical_CheckedChanged(sender As Object, e As EventArgs) Handles cbBreakoutAdultMedical.CheckedChanged
        If initializing = False Then
            ' Setting SelectedIndex to -1 raises SelectedIndexChanged, whose handler stores
            ' SelectedItem (Nothing) in the entity; the assignment that follows then replaces it
            ' with an empty string.
            If cbBreakoutAdultMedical.Checked = False Then
                cmbGroupAdultMedicalBy.SelectedIndex = -1
                currentEntity.GroupAdultMedicalBy = ""
            End If

            If cbBreakoutAdultMedical.Checked = False Then
                cmbGroupMedicalThirdParty.SelectedIndex = -1
                currentEntity.GroupMedicalThirdPartyBy = ""
            End If

            currentEntity.BreakoutAdultMedical = cbBreakoutAdultMedical.Checked

            ' The grouping label and combo are only visible while breakout is checked, so a
            ' grouping cannot be chosen without it.
            lblMedicalGroupBy.Visible = cbBreakoutAdultMedical.Checked
            cmbGroupAdultMedicalBy.Visible = cbBreakoutAdultMedical.Checked

            currentEntity.BreakoutAdultMedical = cbBreakoutAdultMedical.Checked
            lblGroupMed3rdParty.Visible = cbBreakoutAdultMedical.Checked
            cmbGroupMedicalThirdParty.Visible = cbBreakoutAdultMedical.Checked
        End If
    End Sub

    Private Sub cmbGroupAdultMedicalBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGroupAdultMedicalBy.SelectedIndexChanged
        If initializing = False Then
            ' SelectedItem is an Object, so it is converted to the property's type here; with no
            ' selection it is Nothing.
            currentEntity.GroupAdultMedicalBy = cmbGroupAdultMedicalBy.SelectedItem
        End If

    End Sub

    Private Sub cmbGroupMedicalThirdParty_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGroupMedicalThirdParty.SelectedIndexChanged
        If initializing = False Then
            currentEntity.GroupMedicalThirdPartyBy = cmbGroupMedicalThirdParty.SelectedItem
        End If
    End Sub

#Region "Combo Tooltips and Product Map"

    ''' <summary>
    ''' A single handler draws the items of every listed combo box, so any combo that needs the same
    ''' hover tooltip only has to be added to the Handles list.
    ''' </summary>
    Private Sub cmbEntityQBFile_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) _
    Handles cmbEntityQBFile.DrawItem, cmbQBClass.DrawItem, cmbLoyaltyItem.DrawItem,
        cmbDiscountItem.DrawItem, cmbCardFeesItem.DrawItem, cmbDeliveryFeesItem.DrawItem,
        cmbBillOverrideAccount.DrawItem, cmbBillAPAccount.DrawItem,
        cmbInvAdjustCOGSAccount.DrawItem, cmbInvAdjustInvAssetAccount.DrawItem,
         cmbReturnItem.DrawItem, cmbDropClearingAccount.DrawItem, cmbSalesRecCustomer.DrawItem,
        cmbSubtotalItem.DrawItem, cmbTotalSalesOffsetItem.DrawItem, cmbBillFeesAccount.DrawItem

        ' Index is -1 when there is no item to draw, such as an empty edit area; returning avoids
        ' reading Items(-1).
        If e.Index < 0 Then
            Return
        End If

        ' TryCast gives Nothing for a control that is not a ComboBox, but only combo boxes are
        ' wired to this handler.
        Dim combo As System.Windows.Forms.ComboBox = TryCast(sender, System.Windows.Forms.ComboBox)
        Dim item = combo.Items(e.Index)
        Dim itemText = combo.GetItemText(item)

        e.DrawBackground()
        Using brush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(e.ForeColor)
            e.Graphics.DrawString(itemText, e.Font, brush, e.Bounds)
        End Using
        ' Each drawn item shows its own text for 2000 ms, so the tooltip ends up on whichever item
        ' was drawn last.
        ToolTip1.Show(itemText, combo, 2000)
    End Sub


    Private Sub cmbEntityQBFile_DropDownClosed(sender As Object, e As System.EventArgs) _
    Handles cmbEntityQBFile.DropDownClosed, cmbQBClass.DropDownClosed, cmbLoyaltyItem.DropDownClosed,
         cmbDiscountItem.DropDownClosed, cmbCardFeesItem.DropDownClosed, cmbDeliveryFeesItem.DropDownClosed,
         cmbBillOverrideAccount.DropDownClosed, cmbBillAPAccount.DropDownClosed,
            cmbInvAdjustCOGSAccount.DropDownClosed, cmbInvAdjustInvAssetAccount.DropDownClosed,
              cmbReturnItem.DropDownClosed, cmbDropClearingAccount.DropDownClosed, cmbSalesRecCustomer.DropDownClosed,
        cmbSubtotalItem.DropDownClosed, cmbTotalSalesOffsetItem.DropDownClosed, cmbBillFeesAccount.DropDownClosed

        Dim comboBox As System.Windows.Forms.ComboBox = TryCast(sender, System.Windows.Forms.ComboBox)
        ' Closing the list hides any tooltip left over from drawing its items, so it does not stay
        ' on screen.
        ToolTip1.Hide(comboBox)
    End Sub

    Private Sub lnkMapProducts_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkMapProducts.LinkClicked
        Dim productMap As ProductItemMap = New ProductItemMap()

        ' The map reads its settings from this form before it is shown, and it is disposed after
        ' ShowDialog returns because a modal form is not disposed when it closes.
        productMap.LoadSettings(Me)
        productMap.ShowDialog()
        productMap.Dispose()

        lnkMapProducts.LinkVisited = True
    End Sub

#End Region

    Private Sub cbExciseinSaleAmt_CheckedChanged(sender As Object, e As EventArgs) Handles cbExciseinSaleAmt.CheckedChanged
        If initializing = False Then
            currentEntity.ExciseinSaleAmount = cbExciseinSaleAmt.Checked
        End If
    End Sub

    Private Sub cbSeparateTax_CheckedChanged(sender As Object, e As EventArgs) Handles cbSeparateTax.CheckedChanged
        If initializing = False Then
            currentEntity.SeparateTax = cbSeparateTax.Checked
        End If
    End Sub

    Private Sub cbAlwaysUsePONo_CheckedChanged(sender As Object, e As EventArgs) Handles cbAlwaysUsePONo.CheckedChanged
        If initializing = False Then
            currentEntity.AlwaysUsePONo = cbAlwaysUsePONo.Checked
        End If
    End Sub

    Private Sub cmbBillDate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBillDate.SelectedIndexChanged
        ' This handler has no initializing check, so setting the selection while loading also
        ' assigns BillDate.
        currentEntity.BillDate = cmbBillDate.SelectedItem
    End Sub

End Class
