Imports System.IO
Imports QBSDKHelperV2.QBSDKHelper

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the stored settings: the general options, the QuickBooks files and the entities, with
    ''' the General panel first and an empty entity ready to be filled in.
    ''' </summary>
    Private Sub AppSettingsTree_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' While this is True, change handlers such as txtSharedFolder_TextChanged leave
        ' dataChanged alone, so filling the controls from the stored settings does not count as an
        ' edit.
        initializing = True
        currentEntity = New AppClassHelper.BlazeEntity
        ' SaveSettings compares the saved folder against this copy. If the folder is unchanged,
        ' log retention comes from the text box; otherwise the value stored in the new folder is
        ' kept unless it is zero.
        origAppFolder = appFolder
        txtSharedFolder.Text = appFolder
        txtLogRetention.Text = appSettings.LogFileRetention.ToString
        cbTrxLogging.Checked = appSettings.TrxLogging

        qbFileInfoList = appSettings.QBFileInfoList
        ' Sorts qbFileInfoList by company name and binds a copy of it, with no company file left
        ' selected.
        ResetQBFilesListbox()
        Dim entityQBFiles As New List(Of AppClassHelper.QBFileInfo)
        ' The "<None>" entry at index 0 has an empty path. UpdateQBControls treats that as no
        ' file, and ValidateEntity rejects index 0 as no selection. It lives only in this combo's
        ' list, not in qbFileInfoList.
        entityQBFiles.Add(New AppClassHelper.QBFileInfo With {.QBCompanyname = "<None>", .QBPathOrRealm = ""})
        entityQBFiles.AddRange(qbFileInfoList)
        ' Both members are set before DataSource, so SelectedValue returns the path or realm
        ' string from the first bind. Binding selects "<None>".
        cmbEntityQBFile.DisplayMember = "QBCompanyname"
        cmbEntityQBFile.ValueMember = "QBPathOrRealm"
        cmbEntityQBFile.DataSource = entityQBFiles

        ' If this list is empty at save time, SaveSettings keeps the stored entity list instead.
        entitySettingsList = appSettings.BlazeEntitySettings
        ResetEntityListbox()
        ' cmbBillDate must already hold items, or this throws. ClearQBInfoFields repeats the same
        ' reset.
        cmbBillDate.SelectedIndex = 0

        ' These two lists start empty here, and UpdateQBControls does not refill them.
        qbPaymentItemList = New List(Of ItemPayment)
        qbSalesTaxItemList = New List(Of ItemOtherCharge)
        initializing = False

        UpdateQBControls()
        ResetEntity()
        btnEntityAddUpdate.Enabled = False
        ClearQBInfoFields()
        ' Cleared last because the bindings and resets above can run handlers that set it.
        dataChanged = False

        tvSettings.ExpandAll()
        ShowPanel(panSharedFolder)
    End Sub

    Private Sub tvSettings_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvSettings.AfterSelect
        ' A node with any other text leaves the current panel showing.
        Select Case e.Node.Text
            Case "General"
                ShowPanel(panSharedFolder)
            Case "QB Files"
                ShowPanel(PanQBFiles)
            Case "Entity"
                ShowPanel(panEntity)
        End Select
    End Sub

    Private Sub ShowPanel(panel As Panel)
        ' Exactly one of the three panels is left visible; passing any other panel hides all
        ' three.
        panSharedFolder.Visible = panel Is panSharedFolder
        PanQBFiles.Visible = panel Is PanQBFiles
        panEntity.Visible = panel Is panEntity
    End Sub

    ''' <summary>
    ''' Opens the company file chosen for the entity and fills every QuickBooks list and combo from
    ''' it, each combo from a list of its own with "&lt;Not Selected&gt;" first. With no file open
    ''' the combos hold only "&lt;Not Selected&gt;". qbconn stays set, open or not.
    ''' </summary>
    Private Sub UpdateQBControls()
        ' SelectedValue is the chosen QBPathOrRealm, or "" for "<None>". CStr turns a missing
        ' selection into Nothing, which the empty test also catches.
        Dim qbFile As String = CStr(cmbEntityQBFile.SelectedValue)
        If qbconn Is Nothing Then qbconn = New QBConnection()
        If String.IsNullOrEmpty(qbFile) Then
            qbconn.Close()
        ElseIf Not qbFile.Equals(qbconn.CurrentQBCompanyFileName()) Then
            lblQBFileStatus.ForeColor = Color.Red
            lblQBFileStatus.Text = "Connecting to " & Path.GetFileName(qbFile)
            lblQBFileStatus.Refresh()
            qbconn = New QBConnection()
            ' connInfo is a shared field, so these values carry over to later opens and validity
            ' checks.
            connInfo.UseCurrentOpenQBFile = useCurrentOpenQBFile
            connInfo.QbFileAndPath = qbFile
            qbconn.Open(connInfo)
            If qbconn.isValidQBConnection(connInfo) Then
                lblQBFileStatus.ForeColor = Color.Green
                lblQBFileStatus.Text = Path.GetFileName(qbFile)
            Else
                ' The label stays red from the "Connecting" step, which marks the failure.
                lblQBFileStatus.Text = "Not connected to QuickBooks"
            End If
            lblQBFileStatus.Refresh()
        End If

        ' The lists are read whether or not a connection opened above.
        qbCustomerList = GetCustomerList(ActiveStatus.ActiveOnly)
        qbClassList = GetClassList(ActiveStatus.ActiveOnly)
        qbSubtotalItemList = GetItemSubtotalList(ActiveStatus.ActiveOnly)
        qbDiscountItemList = GetItemDiscountList(ActiveStatus.ActiveOnly)
        qbItemOtherChargeList = GetItemOtherChargeList(ActiveStatus.ActiveOnly)
        qbAllAccountList = GetAccountList(ActiveStatus.ActiveOnly)
        ' These eleven names all refer to the one other-charge list. The combos still stay
        ' independent because BindQBCombo gives each one its own copy.
        qbLoyaltyItemList = qbItemOtherChargeList
        qbCardFeesItemList = qbItemOtherChargeList
        qbDeliveryFeesItemList = qbItemOtherChargeList
        qbCreditItemList = qbItemOtherChargeList
        qbAdjustmentItemList = qbItemOtherChargeList
        qbTotalSalesOffsetItemList = qbItemOtherChargeList
        qbAdjItemList = qbItemOtherChargeList
        qbTipsItemList = qbItemOtherChargeList
        qbDeliveryDiscountItemList = qbItemOtherChargeList
        qbReturnItemList = qbItemOtherChargeList
        qbRoundUpItemList = qbItemOtherChargeList
        qbDepositAccountList = GetAccountList(ActiveStatus.ActiveOnly, "Bank", "OtherCurrentAsset")
        qbBillAPAccountList = GetAccountList(ActiveStatus.ActiveOnly, "AccountsPayable")
        qbBillExciseCOGSAccountList = GetAccountList(ActiveStatus.ActiveOnly, "CostOfGoodsSold")
        qbBillFeesAccountList = GetAccountList(ActiveStatus.ActiveOnly, "Expense", "CostOfGoodsSold")
        qbBillOverrideAccountList = GetAccountList(ActiveStatus.ActiveOnly, "OtherCurrentAsset")
        qbDropClearingAccountList = GetAccountList(ActiveStatus.ActiveOnly, "Bank", "OtherCurrentAsset")
        qbCashDropAccountList = qbAllAccountList
        qbInvAdjustAccountList = qbAllAccountList
        qbInvAdjustInvAssetAccountList = GetAccountList(ActiveStatus.ActiveOnly, "OtherCurrentAsset")
        qbInvAdjustCOGSAccountList = GetAccountList(ActiveStatus.ActiveOnly, "CostOfGoodsSold")

        BindQBCombo(cmbSalesRecCustomer, qbCustomerList)
        BindQBCombo(cmbQBClass, qbClassList)
        BindQBCombo(cmbSubtotalItem, qbSubtotalItemList)
        BindQBCombo(cmbDiscountItem, qbDiscountItemList)
        BindQBCombo(cmbLoyaltyItem, qbLoyaltyItemList)
        BindQBCombo(cmbCardFeesItem, qbCardFeesItemList)
        BindQBCombo(cmbDeliveryFeesItem, qbDeliveryFeesItemList)
        BindQBCombo(cmbCreditItem, qbCreditItemList)
        BindQBCombo(cmbAdjustmentItem, qbAdjustmentItemList)
        BindQBCombo(cmbTotalSalesOffsetItem, qbTotalSalesOffsetItemList)
        BindQBCombo(cmbAdjItem, qbAdjItemList)
        BindQBCombo(cmbTipsItem, qbTipsItemList)
        BindQBCombo(cmbDeliveryDiscountItem, qbDeliveryDiscountItemList)
        BindQBCombo(cmbReturnItem, qbReturnItemList)
        BindQBCombo(cmbRoundUpItem, qbRoundUpItemList)
        BindQBCombo(cmbDepositToAcct, qbDepositAccountList)
        BindQBCombo(cmbBillAPAccount, qbBillAPAccountList)
        BindQBCombo(cmbBillExciseCOGSAccount, qbBillExciseCOGSAccountList)
        BindQBCombo(cmbBillFeesAccount, qbBillFeesAccountList)
        BindQBCombo(cmbBillOverrideAccount, qbBillOverrideAccountList)
        BindQBCombo(cmbDropClearingAccount, qbDropClearingAccountList)
        BindQBCombo(cmbInvAdjustInvAssetAccount, qbInvAdjustInvAssetAccountList)
        BindQBCombo(cmbInvAdjustCOGSAccount, qbInvAdjustCOGSAccountList)
    End Sub

    ''' <summary>Binds the combo to a new list: "&lt;Not Selected&gt;" (ListID "") and then the
    ''' entries by full name.</summary>
    Private Sub BindQBCombo(Of T As New)(combo As ComboBox, entries As List(Of T))
        ' Declared As Object, so the members below are set by late binding. A T lacking ListID,
        ' Name or FullName fails at run time, not at compile time.
        Dim notSelected As Object = New T
        notSelected.ListID = ""
        notSelected.Name = "<Not Selected>"
        notSelected.FullName = "<Not Selected>"
        ' The placeholder is added before the sorted entries, so it stays at index 0 however the
        ' names sort.
        Dim comboList As New List(Of T) From {CType(notSelected, T)}
        comboList.AddRange(entries.OrderBy(Function(x) CStr(CObj(x).FullName)))
        ' Clearing DataSource first detaches the old list, so the member names are applied before
        ' the new list binds. Binding then selects index 0, the placeholder, which ValidateEntity
        ' counts as no pick.
        combo.DataSource = Nothing
        combo.DisplayMember = "FullName"
        combo.ValueMember = "ListID"
        combo.DataSource = comboList
    End Sub

End Class
