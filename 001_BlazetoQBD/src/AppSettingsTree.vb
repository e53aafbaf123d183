' Holds the state behind a settings form: Windows Forms controls (combo boxes, check boxes,
' labels, a date picker, a list box, a link label and a tooltip) and the data those controls work
' with. The data fields are lists of `AppClassHelper` records and of `QBSDKHelperV2` item,
' account, customer, class and `DataExtDef` types, plus `current`/`initial` object pairs, integer
' selection indexes and Boolean mode flags. No methods are declared here, so these fields are the
' form's shared state and set no call order of their own.
Imports BlazeAPIHelper
Imports QBSDKHelperV2
Imports QBSDKHelperV2.QBSDKHelper

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container whose registered components can be disposed along with the form; it stays
    ''' `Nothing` until assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' `WithEvents` lets methods that name these controls in a `Handles` clause receive their
    ''' events, and the handler hookup follows whenever a field is reassigned. `Friend` opens them
    ''' to the whole assembly.
    ''' </summary>
    Friend WithEvents lblDiscountItem As System.Windows.Forms.Label
    Friend WithEvents cmbTotalSalesOffsetItem As System.Windows.Forms.ComboBox
    Friend WithEvents lblTotalSalesOffsetItem As System.Windows.Forms.Label
    Friend WithEvents cmbSubtotalItem As System.Windows.Forms.ComboBox
    Friend WithEvents lblSubtotalItem As System.Windows.Forms.Label
    Friend WithEvents cmbSalesRecCustomer As System.Windows.Forms.ComboBox
    Friend WithEvents lblSalesRecCustomer As System.Windows.Forms.Label
    Friend WithEvents dtReceiptLastProcessed As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblReceiptLastProcessed As System.Windows.Forms.Label
    Friend WithEvents lblAdultMedical As System.Windows.Forms.Label
    Friend WithEvents cbBreakoutAdultMedical As System.Windows.Forms.CheckBox
    Friend WithEvents cmbGroupAdultMedicalBy As System.Windows.Forms.ComboBox
    Friend WithEvents cmbGroupMedicalThirdParty As System.Windows.Forms.ComboBox
    Friend WithEvents lblGroupMed3rdParty As System.Windows.Forms.Label
    Friend WithEvents lblMedicalGroupBy As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbTrxLogging As System.Windows.Forms.CheckBox
    Friend WithEvents lnkMapProducts As System.Windows.Forms.LinkLabel
    Friend WithEvents lbEntity As System.Windows.Forms.ListBox
    Friend WithEvents cmbRoundUpItem As System.Windows.Forms.ComboBox
    Friend WithEvents lblRoundUp As System.Windows.Forms.Label
    Friend WithEvents cbRoundUp As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblExciseinSaleAmt As System.Windows.Forms.Label
    Friend WithEvents cbExciseinSaleAmt As System.Windows.Forms.CheckBox
    Friend WithEvents cmbBillFeesAccount As System.Windows.Forms.ComboBox
    Friend WithEvents lblFees As System.Windows.Forms.Label
    Friend WithEvents lblSeparateTax As System.Windows.Forms.Label
    Friend WithEvents cbSeparateTax As System.Windows.Forms.CheckBox
    Friend WithEvents cmbAdjItem As System.Windows.Forms.ComboBox
    Friend WithEvents lblAdjItem As System.Windows.Forms.Label
    Friend WithEvents lblTips As System.Windows.Forms.Label
    Friend WithEvents cmbTipsItem As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDeliveryDiscountItem As System.Windows.Forms.ComboBox
    Friend WithEvents lblDeliveryDiscount As System.Windows.Forms.Label
    Friend WithEvents cmbBillExciseCOGSAccount As System.Windows.Forms.ComboBox
    Friend WithEvents cbAlwaysUsePONo As System.Windows.Forms.CheckBox
    Friend WithEvents cmbBillDate As System.Windows.Forms.ComboBox
    Friend WithEvents lblBillDate As System.Windows.Forms.Label

    Private compName As String
    Private dbErrMessage As String
    Private origAppFolder As String
    ''' <summary>
    ''' `currentQBFileInfo` and `initialQBFileInfo` are separate references, so the current one can
    ''' be reassigned without losing the initial one.
    ''' </summary>
    Private qbFileInfoList As List(Of AppClassHelper.QBFileInfo)
    Private currentQBFileInfo As AppClassHelper.QBFileInfo
    Private initialQBFileInfo As AppClassHelper.QBFileInfo
    ''' <summary>
    ''' Integer index; it reads 0 until assigned, which is also a valid list position.
    ''' </summary>
    Private lbQBFileInfoLastIndex As Integer
    Private BlazeLocationList As List(Of String)
    Private dsnList As List(Of String)
    ''' <summary>
    ''' The entity list and the current/initial entity pair mirror the file-info trio above.
    ''' `currentEntity` is `Friend`, so other types in the assembly can read or replace it.
    ''' </summary>
    Private entitySettingsList As List(Of AppClassHelper.BlazeEntity)
    Friend currentEntity As AppClassHelper.BlazeEntity
    Private initialEntity As AppClassHelper.BlazeEntity
    ''' <summary>
    ''' Each list here starts as `Nothing`, not as an empty list, so it must be assigned before it
    ''' is counted or enumerated. Those marked `Friend` are visible across the assembly, and the
    ''' rest only inside this class.
    ''' </summary>
    Private qbCustomerList As List(Of QBSDKHelperV2.QBSDKHelper.Customer)
    Private qbClassList As List(Of QBSDKHelperV2.QBSDKHelper.Class)
    Friend qbItemOtherChargeList As List(Of ItemOtherCharge)
    Friend qbAllAccountList As List(Of Account)
    Friend qbDepositAccountList As List(Of Account)
    Friend qbSalesTaxItemList As List(Of ItemOtherCharge)
    Private qbLoyaltyItemList As List(Of ItemOtherCharge)
    Private qbCardFeesItemList As List(Of ItemOtherCharge)
    Private qbDeliveryFeesItemList As List(Of ItemOtherCharge)
    Private qbCreditItemList As List(Of ItemOtherCharge)
    Private qbAdjustmentItemList As List(Of ItemOtherCharge)
    Private qbTotalSalesOffsetItemList As List(Of ItemOtherCharge)
    Friend qbPaymentItemList As List(Of ItemPayment)
    Friend qbRefundItemList As List(Of ItemPayment)
    Private qbDebitPaymentItemList As List(Of ItemPayment)
    Private qbCashlessATMItemList As List(Of ItemPayment)
    Private qbPointsItemList As List(Of ItemOtherCharge)
    Friend qbPaymentOffsetItemList As List(Of ItemOtherCharge)
    Private qbDebitOffsetItemList As List(Of ItemOtherCharge)
    Private qbCreditPaymentItemList As List(Of ItemPayment)
    Private qbSubtotalItemList As List(Of ItemSubtotal)
    Private qbDiscountItemList As List(Of ItemDiscount)
    Private qbReturnItemList As List(Of ItemOtherCharge)
    Private qbRoundUpItemList As List(Of ItemOtherCharge)
    Private qbBillAPAccountList As List(Of Account)
    Private qbBillOverrideAccountList As List(Of Account)
    Private qbBillExciseCOGSAccountList As List(Of Account)
    Private qbBillFeesAccountList As List(Of Account)
    Private qbVendorUsageCFList As List(Of DataExtDef)
    Private qbDropClearingAccountList As List(Of Account)
    Friend qbInvAdjustInvAssetAccountList As List(Of Account)
    Friend qbInvAdjustCOGSAccountList As List(Of Account)

    ''' <summary>
    ''' Lists of the same `ItemOtherCharge` type, kept as separate fields so each can hold a
    ''' different set.
    ''' </summary>
    Private qbAdjItemList As List(Of ItemOtherCharge)
    Private qbTipsItemList As List(Of ItemOtherCharge)
    Private qbDeliveryDiscountItemList As List(Of ItemOtherCharge)


    ''' <summary>
    ''' An account list, a `BlazeXref` list and two integer indexes for the cash-drop case; both
    ''' indexes are 0 until set.
    ''' </summary>
    Private qbCashDropAccountList As List(Of Account)
    Private BlazeCashDropXRefList As List(Of AppClassHelper.BlazeXref)
    Private BlazeCashDropToFromIdx As Integer
    Private qbCashDropAcctIdx As Integer

    ''' <summary>
    ''' Same shape as the cash-drop group: two indexes, an account list and a `BlazeXref` list, here
    ''' for inventory-adjust reasons.
    ''' </summary>
    Private BlazeInvAdjustReasonIdx As Integer
    Private qbInvAdjustReasonAcctIdx As Integer
    Private qbInvAdjustAccountList As List(Of Account)
    Private BlazeInvAdjustXRefList As List(Of AppClassHelper.BlazeXref)

    ''' <summary>
    ''' Three more integer indexes and a folder path string, which are 0 and `Nothing` until set.
    ''' </summary>
    Private lbEntityLastIndex As Integer
    Private defaultSharedFolderPath As String
    Private BlazeDbMapIdx As Integer
    Private qbDbMapIdx As Integer


    ''' <summary>
    ''' Boolean flags that start as `False`.
    ''' </summary>
    Private dataChanged As Boolean
    Private initializing As Boolean
    Private changemode As Boolean

    ''' <summary>
    ''' Starts as `False` until assigned.
    ''' </summary>
    Private IsShopKeyValid As Boolean
End Class
