' Lets the user map each blaze payment type to three QB items: a payment item, an offset item and
' a refund item, one grid row per payment type. LoadSettings must run first, because it stores the
' settings tree, builds the grid columns and combo lists, and then loads the entity's saved rows.
' The fetch button scans recent daily transaction pages for distinct payment options and adds rows
' for unseen ones. Row events check and save each edited row into the entity's cross-reference
' list, and Update checks the whole grid before writing the sorted list. The initializing flag
' keeps the row handlers quiet while code adds rows.
Imports BlazeAPIHelper.BlazeAPI
Imports BlazeAPIHelper.BlazeAPI.APITransactions
Imports QBSDKHelperV2

Public Class PaymentItemMap
    ''' <summary>
    ''' Shared settings object; it holds the current entity, the cached QB item lists and the
    ''' selected company file, and this form writes its result back into it.
    ''' </summary>
    Private parentAppSettings As AppSettingsTree
    Private blazeData As BlazeData
    ''' <summary>
    ''' Created empty in SetupPaymentItemMapXrefGrid and not filled anywhere in this class, so the
    ''' row-copy loop there has nothing to iterate.
    ''' </summary>
    Private blazePaymentItemXRefList As List(Of AppClassHelper.PaymentXref)

    ''' <summary>
    ''' Column positions, looked up by header text once the columns are inserted; every cell access
    ''' in this class goes through these rather than fixed numbers.
    ''' </summary>
    Private blazepaymentItemIdx As Integer
    Private qbPaymentItemIdx As Integer
    Private qbOffsetItemIdx As Integer
    Private qbRefundItemIdx As Integer
    ''' <summary>
    ''' True while code adds or fills rows, so RowEnter, RowValidating and RowValidated skip their
    ''' work and do not reset cells or prompt the user mid-load.
    ''' </summary>
    Private initializing As Boolean

    Friend Sub LoadSettings(ByVal appSettings As AppSettingsTree)
        parentAppSettings = appSettings

        ' Order matters: the columns and index fields must exist before LoadCurrentItems writes
        ' cells through those indices.
        SetupPaymentItemMapXrefGrid()
        LoadCurrentItems()
    End Sub

    Private Sub btnGetPaymentMethods_Click(sender As Object, e As EventArgs) Handles btnGetPaymentMethods.Click
        Dim offsetCnt As Integer = 0
        Dim moreTrans As Boolean = True
        ' With the start at today minus 31 days and the end at yesterday, the inclusive date loop
        ' below queries 31 calendar days, one day per pass.
        Dim queryDate As Date = Date.Now.AddDays(-31)
        Dim transactions As Transaction
        Dim transValue As Value
        Dim endQueryDate As Date
        Dim paymentMethods As List(Of String)
        Dim paymentOption As String
        Dim shopId As String
        Dim itemFound As Boolean
        Dim grdIdx As Integer

        paymentMethods = New List(Of String)

        'GetTransactions
        endQueryDate = Date.Now.AddDays(-1)
        shopId = parentAppSettings.currentEntity.ShopKey

        LblStatus.Visible = True
        Try
            ' Compares only the date parts, so the time of day from Date.Now does not affect
            ' whether the last day is included.
            While Not queryDate.Date > endQueryDate.Date
                LblStatus.Text = "Retrieving Payment Types from past 30 days... " & queryDate.ToShortDateString
                LblStatus.Refresh()
                ' Pages through one day's transactions 100 at a time. For example, 250
                ' transactions give requests at offsets 0, 100 and 200; the third page returns 50,
                ' which ends the day.
                While moreTrans = True
                    transactions = APITransactions.GetTransactions("YOUR_BLAZE_API_KEY",
                                                                   shopId,
                                                                   queryDate.ToShortDateString,
                                                                   offsetCnt.ToString,
                                                                   "100")

                    If Not transactions Is Nothing Then
                        ' Collects each distinct payment option string exactly as returned; the
                        ' case-insensitive match happens later against the grid.
                        If transactions.values.Count > 0 Then
                            For Each transValue In transactions.values

                                paymentOption = transValue.cart.paymentOption

                                If Not paymentMethods.Contains(paymentOption) Then
                                    paymentMethods.Add(paymentOption)
                                End If
                            Next
                        End If
                    End If

                    ' A full page of exactly 100 means more may follow. A null response or a short
                    ' page ends the current day, and the counters are reset below for the next
                    ' day.
                    If Not transactions Is Nothing AndAlso transactions.values.Count = 100 Then 'get more transactions
                        offsetCnt += 100
                    Else
                        moreTrans = False
                    End If
                End While
                moreTrans = True
                offsetCnt = 0
                queryDate = queryDate.AddDays(1)
            End While

        Catch ex As Exception
            MessageBox.Show("Exception Error: " & ex.Message, "Exception Error", MessageBoxButtons.OK)
            MsgBox(ex.StackTrace.ToString, vbOKOnly)
            ' Any failure discards everything gathered so far, so no rows are added. The
            ' completion message below is still shown.
            paymentMethods = New List(Of String)
        End Try

        If paymentMethods.Count > 0 Then
            itemFound = False
            For Each paymentOption In paymentMethods
                itemFound = False
                For Each row As DataGridViewRow In dgvPaymentItemMap.Rows
                    If Not row.IsNewRow Then
                        ' Matching is trimmed and case-insensitive, so "cash " finds an existing
                        ' "Cash" row and no duplicate row is added.
                        If row.Cells(blazepaymentItemIdx).Value.ToString.ToUpper.Trim = paymentOption.ToUpper.Trim Then
                            itemFound = True
                        End If
                    End If
                Next

                If itemFound = False Then
                    ' Set around the programmatic add so RowEnter and the validation handlers do
                    ' not act on the new row while its cells are filled.
                    initializing = True
                    grdIdx = dgvPaymentItemMap.Rows.Add()
                    dgvPaymentItemMap.Rows(grdIdx).Cells(blazepaymentItemIdx).Value = paymentOption
                    ' Empty strings are the ListID of the "<Not Selected>" entries, so new rows
                    ' show that text until the user picks items.
                    dgvPaymentItemMap.Rows(grdIdx).Cells(qbPaymentItemIdx).Value = ""
                    dgvPaymentItemMap.Rows(grdIdx).Cells(qbOffsetItemIdx).Value = ""
                    dgvPaymentItemMap.Rows(grdIdx).Cells(qbRefundItemIdx).Value = ""
                    initializing = False
                End If
            Next
        End If

        MessageBox.Show("Payment Options retrieved")
        LblStatus.Text = "Done Retriving Payment Methods"
        LblStatus.Visible = True
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Dim paymentXref As AppClassHelper.PaymentXref
        Dim paymentXrefList As List(Of AppClassHelper.PaymentXref)
        Dim row As DataGridViewRow

        ' The settings are changed and the form is closed only when the whole grid passes
        ' ValidateGrid; otherwise the form stays open with the offending cell in edit mode.
        If ValidateGrid() Then
            paymentXrefList = New List(Of AppClassHelper.PaymentXref)

            For Each row In dgvPaymentItemMap.Rows
                If Not row.IsNewRow Then
                    paymentXref = New AppClassHelper.PaymentXref
                    ' Only the blaze value is trimmed; the combo cells store ListIDs, which are
                    ' copied as they are.
                    paymentXref.BlazeValue = row.Cells(blazepaymentItemIdx).Value.ToString.Trim
                    paymentXref.QBPaymentItemListID = row.Cells(qbPaymentItemIdx).Value.ToString
                    paymentXref.QBPaymentOffsetListID = row.Cells(qbOffsetItemIdx).Value.ToString
                    paymentXref.QbRefundItemListID = row.Cells(qbRefundItemIdx).Value.ToString
                    paymentXrefList.Add(paymentXref)
                End If
            Next

            ' Sorted by upper-cased blaze value, so the saved order ignores case. For example,
            ' "visa", "Cash" and "amex" are saved as amex, Cash, visa.
            If paymentXrefList.Count > 1 Then paymentXrefList.Sort(Function(x, y) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
            ' Replaces the entity's whole list instead of merging, so rows deleted in the grid
            ' disappear from the settings.
            parentAppSettings.currentEntity.PaymentItemXref = paymentXrefList

            Me.Close()
        End If
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub PaymentItemMap_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Not blazeData Is Nothing Then
        End If
    End Sub

    ''' <summary>
    ''' Prepares the three QB item lists, builds the four grid columns, binds each combo column to
    ''' its list, and presets the item cells to the "&lt;Not Selected&gt;" placeholder.
    ''' </summary>
    Private Sub SetupPaymentItemMapXrefGrid()
        Dim qbItemPayment As QBSDKHelper.ItemPayment
        Dim qbOtherChargeItem As QBSDKHelper.ItemOtherCharge
        Dim qbRefundItem As QBSDKHelper.ItemPayment

        ' Placeholder entries with an empty ListID. Because the combo columns use ListID as their
        ' value, a cell value of "" displays as "<Not Selected>", which the validation code tests
        ' for.
        qbItemPayment = New QBSDKHelper.ItemPayment With {.ListID = "", .Name = "<Not Selected>"}
        qbOtherChargeItem = New QBSDKHelper.ItemOtherCharge With {.ListID = "", .Name = "<Not Selected>"}
        qbRefundItem = New QBSDKHelper.ItemPayment With {.ListID = "", .Name = "<Not Selected>"}

        ' The lists are cached on the settings object. They are fetched, sorted and given the
        ' placeholder only while empty, so reopening the form reuses them without inserting a
        ' second placeholder.
        If parentAppSettings.qbPaymentItemList Is Nothing Then parentAppSettings.qbPaymentItemList = New List(Of QBSDKHelper.ItemPayment)
        If parentAppSettings.qbPaymentItemList.Count = 0 Then
            ' Items are queried only when a company file is selected. Without one, the list gets
            ' only the placeholder.
            If Not String.IsNullOrEmpty(parentAppSettings.cmbEntityQBFile.SelectedValue) Then _
                parentAppSettings.qbPaymentItemList = AppMethodHelper.GetItemPaymentList(QBSDKHelper.ActiveStatus.ActiveOnly)
            ' Sorted by name before the placeholder goes in at index 0, so "<Not Selected>" stays
            ' first in each drop-down.
            parentAppSettings.qbPaymentItemList.Sort(Function(x, y) x.Name.CompareTo(y.Name))
            parentAppSettings.qbPaymentItemList.Insert(0, qbItemPayment)
        End If

        If parentAppSettings.qbPaymentOffsetItemList Is Nothing Then parentAppSettings.qbPaymentOffsetItemList = New List(Of QBSDKHelper.ItemOtherCharge)
        If parentAppSettings.qbPaymentOffsetItemList.Count = 0 Then
            If Not String.IsNullOrEmpty(parentAppSettings.cmbEntityQBFile.SelectedValue) Then _
                parentAppSettings.qbPaymentOffsetItemList = AppMethodHelper.GetItemOtherChargeList(QBSDKHelper.ActiveStatus.ActiveOnly)
            parentAppSettings.qbPaymentOffsetItemList.Sort(Function(x, y) x.Name.CompareTo(y.Name))
            parentAppSettings.qbPaymentOffsetItemList.Insert(0, qbOtherChargeItem)
        End If

        If parentAppSettings.qbRefundItemList Is Nothing Then parentAppSettings.qbRefundItemList = New List(Of QBSDKHelper.ItemPayment)
        If parentAppSettings.qbRefundItemList.Count = 0 Then
            If Not String.IsNullOrEmpty(parentAppSettings.cmbEntityQBFile.SelectedValue) Then _
                parentAppSettings.qbRefundItemList = AppMethodHelper.GetItemPaymentList(QBSDKHelper.ActiveStatus.ActiveOnly)
            parentAppSettings.qbRefundItemList.Sort(Function(x, y) x.Name.CompareTo(y.Name))
            parentAppSettings.qbRefundItemList.Insert(0, qbRefundItem)
        End If

        blazePaymentItemXRefList = New List(Of AppClassHelper.PaymentXref)
        dgvPaymentItemMap.AllowUserToAddRows = True
        dgvPaymentItemMap.AllowUserToDeleteRows = True

        CommonMethod.InsertGridTextColumn(dgvPaymentItemMap, 0, "blaze Payment Type", "blazePayment", False, True, 200, "Cell", "", True, "")
        CommonMethod.InsertGridComboBoxColumn(dgvPaymentItemMap, 1, "QB Payment Item", "QBPaymentItem", False, True, 30, "Fill", "", False)
        CommonMethod.InsertGridComboBoxColumn(dgvPaymentItemMap, 2, "QB Offset Item", "QBOffsetItem", False, True, 30, "Fill", "", False)
        CommonMethod.InsertGridComboBoxColumn(dgvPaymentItemMap, 3, "QB Refund Item", "QBRefundItem", False, True, 30, "Fill", "", False)

        ' Indices come from the header text passed to the insert helpers, so these strings must
        ' match the ones used just above.
        blazepaymentItemIdx = dgvPaymentItemMap.Columns.IndexOf(dgvPaymentItemMap.Columns.Item("blaze Payment Type"))
        qbPaymentItemIdx = dgvPaymentItemMap.Columns.IndexOf(dgvPaymentItemMap.Columns.Item("QB Payment Item"))
        qbOffsetItemIdx = dgvPaymentItemMap.Columns.IndexOf(dgvPaymentItemMap.Columns.Item("QB Offset Item"))
        qbRefundItemIdx = dgvPaymentItemMap.Columns.IndexOf(dgvPaymentItemMap.Columns.Item("QB Refund Item"))

        ' DisplayMember and ValueMember make each cell hold a ListID while showing the item name;
        ' the saved cross-reference stores those ListIDs.
        DirectCast(dgvPaymentItemMap.Columns.Item(qbPaymentItemIdx), DataGridViewComboBoxColumn).DisplayMember = "Name"
        DirectCast(dgvPaymentItemMap.Columns.Item(qbPaymentItemIdx), DataGridViewComboBoxColumn).ValueMember = "ListID"
        DirectCast(dgvPaymentItemMap.Columns.Item(qbPaymentItemIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbPaymentItemList
        DirectCast(dgvPaymentItemMap.Columns.Item(qbOffsetItemIdx), DataGridViewComboBoxColumn).DisplayMember = "Name"
        DirectCast(dgvPaymentItemMap.Columns.Item(qbOffsetItemIdx), DataGridViewComboBoxColumn).ValueMember = "ListID"
        DirectCast(dgvPaymentItemMap.Columns.Item(qbOffsetItemIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbPaymentOffsetItemList

        DirectCast(dgvPaymentItemMap.Columns.Item(qbRefundItemIdx), DataGridViewComboBoxColumn).DisplayMember = "Name"
        DirectCast(dgvPaymentItemMap.Columns.Item(qbRefundItemIdx), DataGridViewComboBoxColumn).ValueMember = "ListID"
        DirectCast(dgvPaymentItemMap.Columns.Item(qbRefundItemIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbRefundItemList

        initializing = True
        ' The list was created empty above, so in this method the Else branch runs and presets row
        ' 0's three item cells to the placeholder ListID.
        If Not blazePaymentItemXRefList Is Nothing Then
            If blazePaymentItemXRefList.Count > 0 Then
                For Each paymentXref In blazePaymentItemXRefList
                    Dim k As Integer
                    k = dgvPaymentItemMap.Rows.Add
                    dgvPaymentItemMap.Rows(k).Cells(blazepaymentItemIdx).Value = paymentXref.BlazeValue
                    If String.IsNullOrEmpty(paymentXref.QBPaymentItemListID) Then
                        dgvPaymentItemMap.Rows(k).Cells(qbPaymentItemIdx).Value = qbItemPayment.ListID
                    Else
                        ' A saved ListID is kept only when exactly one item in the bound list has
                        ' it. Otherwise the placeholder is used, so the combo cell never holds a
                        ' value missing from its data source.
                        Dim matches = (From x In parentAppSettings.qbPaymentItemList
                            Where x.ListID = paymentXref.QBPaymentItemListID)
                        If matches.Count = 1 Then
                            dgvPaymentItemMap.Rows(k).Cells(qbPaymentItemIdx).Value = matches.Single.ListID
                        Else
                            dgvPaymentItemMap.Rows(k).Cells(qbPaymentItemIdx).Value = qbItemPayment.ListID
                        End If


                    End If
                    If String.IsNullOrEmpty(paymentXref.QBPaymentOffsetListID) Then
                        dgvPaymentItemMap.Rows(k).Cells(qbOffsetItemIdx).Value = qbOtherChargeItem.ListID
                    Else
                        Dim matches = (From x In parentAppSettings.qbPaymentOffsetItemList
                            Where x.ListID = paymentXref.QBPaymentOffsetListID)

                        If matches.Count = 1 Then
                            dgvPaymentItemMap.Rows(k).Cells(qbOffsetItemIdx).Value = matches.Single.ListID
                        Else
                            dgvPaymentItemMap.Rows(k).Cells(qbOffsetItemIdx).Value = qbOtherChargeItem.ListID
                        End If
                    End If
                    If String.IsNullOrEmpty(paymentXref.QbRefundItemListID) Then
                        dgvPaymentItemMap.Rows(k).Cells(qbRefundItemIdx).Value = qbRefundItem.ListID
                    Else
                        Dim matches = (From x In parentAppSettings.qbRefundItemList
                            Where x.ListID = paymentXref.QbRefundItemListID)

                        If matches.Count = 1 Then
                            dgvPaymentItemMap.Rows(k).Cells(qbRefundItemIdx).Value = matches.Single.ListID
                        Else
                            dgvPaymentItemMap.Rows(k).Cells(qbRefundItemIdx).Value = qbRefundItem.ListID
                        End If
                    End If
                Next
            Else
                dgvPaymentItemMap.Rows(0).Cells(qbPaymentItemIdx).Value = qbItemPayment.ListID
                dgvPaymentItemMap.Rows(0).Cells(qbOffsetItemIdx).Value = qbOtherChargeItem.ListID
                dgvPaymentItemMap.Rows(0).Cells(qbRefundItemIdx).Value = qbRefundItem.ListID
            End If
        Else
            dgvPaymentItemMap.Rows(0).Cells(qbPaymentItemIdx).Value = qbItemPayment.ListID
            dgvPaymentItemMap.Rows(0).Cells(qbOffsetItemIdx).Value = qbOtherChargeItem.ListID
            dgvPaymentItemMap.Rows(0).Cells(qbRefundItemIdx).Value = qbRefundItem.ListID
        End If
        initializing = False

        ' Clears the initial selection so no row or cell starts out highlighted.
        dgvPaymentItemMap.ClearSelection()
    End Sub

    ''' <summary>
    ''' Copies the entity's saved cross-reference into grid rows. Unlike the matching in
    ''' SetupPaymentItemMapXrefGrid, the ListIDs are written directly; an ID absent from a combo
    ''' list raises DataError, whose handler blanks the cell.
    ''' </summary>
    Private Sub LoadCurrentItems()
        Dim i As Integer

        If Not parentAppSettings.currentEntity.PaymentItemXref Is Nothing Then
            If parentAppSettings.currentEntity.PaymentItemXref.Count > 0 Then
                ' Without this flag, RowEnter and RowValidated could fire during the adds and
                ' rewrite cells or the entity list from a half-filled grid.
                initializing = True
                For Each itemXref In parentAppSettings.currentEntity.PaymentItemXref
                    i = dgvPaymentItemMap.Rows.Add()
                    dgvPaymentItemMap.Rows(i).Cells(blazepaymentItemIdx).Value = itemXref.BlazeValue
                    dgvPaymentItemMap.Rows(i).Cells(qbPaymentItemIdx).Value = itemXref.QBPaymentItemListID
                    dgvPaymentItemMap.Rows(i).Cells(qbOffsetItemIdx).Value = itemXref.QBPaymentOffsetListID
                    dgvPaymentItemMap.Rows(i).Cells(qbRefundItemIdx).Value = itemXref.QbRefundItemListID
                Next
                initializing = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the three item columns of a newly entered row the empty ListID, so they show "&lt;Not
    ''' Selected&gt;".
    ''' </summary>
    Private Sub dgvPaymentItemMap_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPaymentItemMap.RowEnter
        ' Skipped while code adds rows, so rows filled programmatically keep their values.
        If Not initializing Then
            If dgvPaymentItemMap.Rows(e.RowIndex).IsNewRow Then
                dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbPaymentItemIdx).Value = ""
                dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbOffsetItemIdx).Value = ""
                dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbRefundItemIdx).Value = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blocks leaving an edited row until all three QB items are chosen and its blaze value is
    ''' unique; setting e.Cancel keeps focus on the row.
    ''' </summary>
    Private Sub dgvPaymentItemMap_RowValidating(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvPaymentItemMap.RowValidating
        Dim rowIdx As Integer
        Dim blazeItem As String

        If Not initializing Then
            If Not dgvPaymentItemMap.Rows(e.RowIndex).IsNewRow Then
                ' The blaze value is compared after trimming and upper-casing, so " Cash" and
                ' "CASH" count as the same payment type.
                blazeItem = dgvPaymentItemMap.Rows(e.RowIndex).Cells(blazepaymentItemIdx).FormattedValue.ToString.Trim.ToUpper

                ' The test uses FormattedValue, meaning the displayed name, so it catches cells
                ' whose ListID is the placeholder's empty value.
                If dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbPaymentItemIdx).FormattedValue = "<Not Selected>" Or
                    dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbRefundItemIdx).FormattedValue = "<Not Selected>" Or
                    dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbOffsetItemIdx).FormattedValue = "<Not Selected>" Then
                    MessageBox.Show("QuickBooks Payment Item, Offset Item, and Refund Item must be selected")
                    e.Cancel = True
                    ' Focuses the first missing item in the order payment, offset, refund and
                    ' opens its editor so the user can choose at once.
                    If dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbPaymentItemIdx).FormattedValue = "<Not Selected>" Then
                        dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbPaymentItemIdx)
                        dgvPaymentItemMap.BeginEdit(True)
                    ElseIf dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbOffsetItemIdx).FormattedValue = "<Not Selected>" Then
                        dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbOffsetItemIdx)
                        dgvPaymentItemMap.BeginEdit(True)
                    Else
                        dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(e.RowIndex).Cells(qbRefundItemIdx)
                        dgvPaymentItemMap.BeginEdit(True)
                    End If
                End If

                ' rowIdx tracks the loop position so the row being validated is not compared with
                ' itself. The loop does not stop at the first match, so each duplicate row shows
                ' its own message.
                rowIdx = 0
                For Each row As DataGridViewRow In dgvPaymentItemMap.Rows
                    If Not row.IsNewRow And Not e.RowIndex = rowIdx Then
                        If row.Cells(blazepaymentItemIdx).FormattedValue.ToString.Trim.ToUpper = blazeItem Then
                            MessageBox.Show("The blaze Payment '" & row.Cells(blazepaymentItemIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                            dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(e.RowIndex).Cells(blazepaymentItemIdx)
                            dgvPaymentItemMap.BeginEdit(True)
                            e.Cancel = True
                        End If
                    End If
                    rowIdx += 1
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after a row passes validation and rebuilds the entity's whole list from the grid. Edits
    ''' that have passed row validation are therefore already in the settings, even if the form is
    ''' later closed with Exit instead of Update.
    ''' </summary>
    Private Sub dgvPaymentItemMap_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPaymentItemMap.RowValidated
        Dim paymentXref As AppClassHelper.PaymentXref
        Dim paymentXrefList As List(Of AppClassHelper.PaymentXref)
        Dim row As DataGridViewRow

        If Not initializing Then
            paymentXrefList = New List(Of AppClassHelper.PaymentXref)

            For Each row In dgvPaymentItemMap.Rows
                If Not row.IsNewRow Then
                    paymentXref = New AppClassHelper.PaymentXref
                    paymentXref.BlazeValue = row.Cells(blazepaymentItemIdx).Value.ToString.Trim
                    paymentXref.QBPaymentItemListID = row.Cells(qbPaymentItemIdx).Value.ToString
                    paymentXref.QBPaymentOffsetListID = row.Cells(qbOffsetItemIdx).Value.ToString
                    paymentXref.QbRefundItemListID = row.Cells(qbRefundItemIdx).Value.ToString
                    paymentXrefList.Add(paymentXref)
                End If
            Next

            ' Uses the same case-insensitive sort as btnUpdate_Click, so both paths save the rows
            ' in the same order.
            If paymentXrefList.Count > 1 Then paymentXrefList.Sort(Function(x, y) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
            parentAppSettings.currentEntity.PaymentItemXref = paymentXrefList
        End If
    End Sub

    ''' <summary>
    ''' Checks every saved row before Update. It stops at the first row with a problem and leaves
    ''' that cell in edit mode.
    ''' </summary>
    Private Function ValidateGrid() As Boolean
        Dim row As DataGridViewRow
        Dim rowIdx As Integer
        Dim blazeItem As String
        Dim validQbItems = True

        ValidateGrid = True
        For rowIdx = 0 To dgvPaymentItemMap.Rows.Count - 1
            row = dgvPaymentItemMap.Rows(rowIdx)
            If Not row.IsNewRow Then
                blazeItem = row.Cells(blazepaymentItemIdx).FormattedValue.ToString.Trim.ToUpper

                ' This whole-grid check requires only the payment and offset items; the refund
                ' column is enforced by RowValidating when the user leaves a row.
                If dgvPaymentItemMap.Rows(rowIdx).Cells(qbPaymentItemIdx).FormattedValue = "<Not Selected>" Or
                    dgvPaymentItemMap.Rows(rowIdx).Cells(qbOffsetItemIdx).FormattedValue = "<Not Selected>" Then
                    MessageBox.Show("QuickBooks Payment Item and Offset Item must be selected")
                    ValidateGrid = False
                    If dgvPaymentItemMap.Rows(rowIdx).Cells(qbPaymentItemIdx).FormattedValue = "<Not Selected>" Then
                        dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(rowIdx).Cells(qbPaymentItemIdx)
                        dgvPaymentItemMap.BeginEdit(True)
                    ElseIf dgvPaymentItemMap.Rows(rowIdx).Cells(qbOffsetItemIdx).FormattedValue = "<Not Selected>" Then
                        dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(rowIdx).Cells(qbOffsetItemIdx)
                        dgvPaymentItemMap.BeginEdit(True)
                    Else
                        dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(rowIdx).Cells(qbRefundItemIdx)
                        dgvPaymentItemMap.BeginEdit(True)
                    End If
                End If

                ' i mirrors the loop position so the outer row is skipped. Exit For stops after
                ' the first duplicate, so only one message is shown per row.
                Dim i = 0
                For Each gridRow As DataGridViewRow In dgvPaymentItemMap.Rows
                    If Not gridRow.IsNewRow And Not rowIdx = i Then
                        If gridRow.Cells(blazepaymentItemIdx).FormattedValue.ToString.Trim.ToUpper = blazeItem Then
                            MessageBox.Show("The blaze Payment '" & gridRow.Cells(blazepaymentItemIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                            ValidateGrid = False
                            dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(rowIdx).Cells(blazepaymentItemIdx)
                            dgvPaymentItemMap.BeginEdit(True)
                            Exit For
                        End If
                    End If
                    i += 1
                Next

                ' Ends the outer scan once a problem is found, so the user handles one problem at
                ' a time.
                If Not ValidateGrid Then Exit For

            End If
        Next

        If Not validQbItems Then
            If MessageBox.Show("Not all items have a QB Payment Item Selected" & vbLf &
                               vbLf &
                               "Are all entries correct?", "Entry Warning",
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Warning) = DialogResult.No Then
                ValidateGrid = False
            End If

        End If


    End Function

    ''' <summary>
    ''' Any value the grid cannot format or parse, such as a saved ListID missing from a combo list,
    ''' is replaced with "", which the combo columns show as "&lt;Not Selected&gt;".
    ''' </summary>
    Private Sub dgvPaymentItemMap_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvPaymentItemMap.DataError
        dgvPaymentItemMap.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
    End Sub
End Class
