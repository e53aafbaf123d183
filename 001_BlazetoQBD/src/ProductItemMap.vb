' Edits a table that maps each Blaze product category name to a QuickBooks inventory asset account
' and a cost of goods sold account for the current entity. LoadSettings must run first:
' SetupProductMapXrefGrid builds the columns, records their indices and binds the two combo
' columns to the settings object's account lists, then LoadCurrentItems fills rows from the
' entity's saved ProductXref list. The refresh button pulls active categories from the Blaze API
' and appends any name not yet in the grid. Row events check each edited row and rewrite the
' entity's ProductXref list, while the update button checks the whole grid, saves a sorted list
' and closes the form. The shared initializing flag keeps rows added by code from triggering the
' row handlers.
Imports System.Drawing.Drawing2D
Imports Microsoft.SqlServer.Server
Public Class ProductItemMap
    ''' <summary>
    ''' Settings object passed to LoadSettings; its current entity is both read and overwritten, and
    ''' its two account lists feed the combo columns.
    ''' </summary>
    Private parentAppSettings As AppSettingsTree
    Private BlazeProductXRefList As List(Of AppClassHelper.ProductXref)
    ''' <summary>
    ''' Column indices set once in SetupProductMapXrefGrid; every cell access in the class goes
    ''' through these three values, so they must be set before any row is added.
    ''' </summary>
    Private BlazeProductIdx As Integer
    Private qbInventoryAssetIdx As Integer
    Private qbCostOfGoodsSoldIdx As Integer
    ''' <summary>
    ''' True while code adds or fills rows, so RowEnter, RowValidating and RowValidated leave those
    ''' rows alone.
    ''' </summary>
    Private initializing As Boolean

    ''' <summary>
    ''' Order matters: the grid columns and indices must exist before LoadCurrentItems writes cells
    ''' by index.
    ''' </summary>
    Friend Sub LoadSettings(appSettings As AppSettingsTree)
        parentAppSettings = appSettings

        SetupProductMapXrefGrid()

        LoadCurrentItems()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click

        Try

            ' Only active categories are kept, and a missing or empty category list ends the
            ' refresh with a message and no grid change.
            Dim categories = BlazeAPIHelper.BlazeAPI.APIProductCategories.GetProductCategories("<BLAZE_API_KEY>", parentAppSettings.currentEntity.ShopKey)
            Dim productTypes As New List(Of String)

            If categories IsNot Nothing AndAlso categories.values.Count > 0 Then
                For Each category In categories.values
                    If category.active = True Then
                        productTypes.Add(category.name)
                    End If
                Next
            Else
                MessageBox.Show("Blaze Product Categories Not setup")
                Exit Sub
            End If

            Dim found As Boolean = False
            If productTypes.Count > 0 Then
                For Each p In productTypes
                    found = False
                    For Each row As DataGridViewRow In dgvProductMap.Rows
                        If Not row.IsNewRow Then
                            ' Match is trimmed and case-insensitive, so a category " Flower "
                            ' counts as already present when a row holds "FLOWER".
                            If p.Trim.ToUpper = row.Cells(BlazeProductIdx).Value.ToString.Trim.ToUpper Then
                                found = True
                                Exit For
                            End If
                        End If
                    Next

                    If found = False Then
                        ' The flag is raised around the add so the row handlers do not clear,
                        ' check or save the half-filled row.
                        initializing = True
                        Dim idx = dgvProductMap.Rows.Add
                        dgvProductMap.Rows(idx).Cells(BlazeProductIdx).Value = p
                        ' A new row starts with empty ListIDs in both account cells.
                        dgvProductMap.Rows(idx).Cells(qbInventoryAssetIdx).Value = ""
                        dgvProductMap.Rows(idx).Cells(qbCostOfGoodsSoldIdx).Value = ""
                        initializing = False
                    End If
                Next

            End If


        Catch ex As Exception
            MessageBox.Show("Error getting list Blaze Product Types:" & vbLf & vbLf & ex.Message)
        End Try
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        ' Nothing is saved and the form stays open if any row fails the whole-grid check.
        If ValidateGrid() Then
            Dim newList As New List(Of AppClassHelper.ProductXref)
            For Each row As DataGridViewRow In dgvProductMap.Rows
                If Not row.IsNewRow Then
                    Dim pr As New AppClassHelper.ProductXref
                    ' An empty product cell is stored as an empty string rather than Nothing.
                    pr.BlazeValue = If(row.Cells(BlazeProductIdx).Value, "").ToString.Trim
                    pr.QbInventoryAssetListID = row.Cells(qbInventoryAssetIdx).Value.ToString
                    pr.QbCostOfGoodsSoldListID = row.Cells(qbCostOfGoodsSoldIdx).Value.ToString
                    newList.Add(pr)
                End If
            Next

            If newList.Count > 1 Then
                ' Sorted by upper-cased name so the saved order ignores case, e.g. "edible" sorts
                ' before "Flower".
                newList.Sort(Function(x As AppClassHelper.ProductXref, y As AppClassHelper.ProductXref) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
            End If

            parentAppSettings.currentEntity.ProductXref = newList


            Me.Close()

        End If
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        ' Closes without rebuilding the list, but rows already accepted by RowValidated have
        ' already been written to the entity.
        Me.Close()
    End Sub

    Private Sub SetupProductMapXrefGrid()

        Dim notSelectedAccount As New QBSDKHelperV2.QBSDKHelper.Account
        notSelectedAccount.ListID = ""
        notSelectedAccount.FullName = "<Not Selected>"
        ' The entry is inserted after sorting so it stays first. This changes the list held by the
        ' settings object, not a copy.
        parentAppSettings.qbInvAdjustInvAssetAccountList.Sort(Function(x As QBSDKHelperV2.QBSDKHelper.Account, y As QBSDKHelperV2.QBSDKHelper.Account) x.FullName.CompareTo(y.FullName))
        parentAppSettings.qbInvAdjustInvAssetAccountList.Insert(0, notSelectedAccount)

        parentAppSettings.qbInvAdjustCOGSAccountList.Sort(Function(x As QBSDKHelperV2.QBSDKHelper.Account, y As QBSDKHelperV2.QBSDKHelper.Account) x.FullName.CompareTo(y.FullName))
        parentAppSettings.qbInvAdjustCOGSAccountList.Insert(0, notSelectedAccount)

        BlazeProductXRefList = New List(Of AppClassHelper.ProductXref)
        ' Users may delete rows; each deletion fires RowsRemoved, which shrinks the form.
        dgvProductMap.AllowUserToDeleteRows = True
        Dim idx As Integer = 0

        CommonMethod.InsertGridTextColumn(dgvProductMap, idx, "Blaze Product Type", "BlazeProductType", False, True, 150, "Cell", "", True, "")
        idx += 1

        ' Both account columns are combo boxes whose stored cell value is the account ListID.
        CommonMethod.InsertGridComboBoxColumn(dgvProductMap, idx, "QB Inventory Asset", "QBInventoryAsset", False, True, 30, "Fill", "", False)
        idx += 1

        CommonMethod.InsertGridComboBoxColumn(dgvProductMap, idx, "QB Cost of Goods Sold", "QBCostofGoodsSold", False, True, 30, "Fill", "", False)
        idx += 1

        BlazeProductIdx = dgvProductMap.Columns.IndexOf(dgvProductMap.Columns("Blaze Product Type"))
        qbInventoryAssetIdx = dgvProductMap.Columns.IndexOf(dgvProductMap.Columns("QB Inventory Asset"))
        qbCostOfGoodsSoldIdx = dgvProductMap.Columns.IndexOf(dgvProductMap.Columns("QB Cost of Goods Sold"))

        CType(dgvProductMap.Columns(qbInventoryAssetIdx), DataGridViewComboBoxColumn).DisplayMember = "AccountNumberName"
        CType(dgvProductMap.Columns(qbInventoryAssetIdx), DataGridViewComboBoxColumn).ValueMember = "ListID"
        CType(dgvProductMap.Columns(qbInventoryAssetIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbInvAdjustInvAssetAccountList

        CType(dgvProductMap.Columns(qbCostOfGoodsSoldIdx), DataGridViewComboBoxColumn).DisplayMember = "AccountNumberName"
        CType(dgvProductMap.Columns(qbCostOfGoodsSoldIdx), DataGridViewComboBoxColumn).ValueMember = "ListID"
        CType(dgvProductMap.Columns(qbCostOfGoodsSoldIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbInvAdjustCOGSAccountList

        initializing = True
        ' BlazeProductXRefList is created empty just above, so rows added here only come from that
        ' list; saved rows are added later by LoadCurrentItems.
        If BlazeProductXRefList IsNot Nothing AndAlso BlazeProductXRefList.Count > 0 Then

            For Each p In BlazeProductXRefList
                Dim rowIdx = dgvProductMap.Rows.Add
                dgvProductMap.Rows(rowIdx).Cells(BlazeProductIdx).Value = p.BlazeValue

                If String.IsNullOrEmpty(p.QbInventoryAssetListID) Then
                    dgvProductMap.Rows(rowIdx).Cells(qbInventoryAssetIdx).Value = notSelectedAccount.ListID
                Else
                    ' Only an exact single match on ListID is used; zero or several matches fall
                    ' back to the empty ListID.
                    Dim acctList = (From c In parentAppSettings.qbInvAdjustInvAssetAccountList Where c.ListID = p.QbInventoryAssetListID)
                    If acctList.Count = 1 Then
                        dgvProductMap.Rows(rowIdx).Cells(qbInventoryAssetIdx).Value = acctList.Single.ListID
                    Else
                        dgvProductMap.Rows(rowIdx).Cells(qbInventoryAssetIdx).Value = notSelectedAccount.ListID
                    End If
                End If

                If String.IsNullOrEmpty(p.QbCostOfGoodsSoldListID) Then
                    dgvProductMap.Rows(rowIdx).Cells(qbCostOfGoodsSoldIdx).Value = notSelectedAccount.ListID
                Else
                    Dim acctList = (From c In parentAppSettings.qbInvAdjustCOGSAccountList Where c.ListID = p.QbCostOfGoodsSoldListID)
                    If acctList.Count = 1 Then
                        dgvProductMap.Rows(rowIdx).Cells(qbCostOfGoodsSoldIdx).Value = acctList.Single.ListID
                    Else
                        dgvProductMap.Rows(rowIdx).Cells(qbCostOfGoodsSoldIdx).Value = notSelectedAccount.ListID
                    End If
                End If

            Next
        Else
            ' With no saved rows, the first row, if any, gets empty ListIDs in both account cells.
            If dgvProductMap.Rows.Count > 0 Then
                dgvProductMap.Rows(0).Cells(qbInventoryAssetIdx).Value = notSelectedAccount.ListID
                dgvProductMap.Rows(0).Cells(qbCostOfGoodsSoldIdx).Value = notSelectedAccount.ListID
            End If
        End If
        initializing = False

        ' The handler is attached here rather than with Handles, after the columns and data
        ' sources exist.
        AddHandler dgvProductMap.EditingControlShowing, AddressOf dgvProductMap_EditingControlShowing

        dgvProductMap.ClearSelection()
    End Sub

    Private Sub dgvProductMap_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        If TypeOf e.Control Is ComboBox Then
            Dim cb As ComboBox = TryCast(e.Control, ComboBox)
            ' Resets the editing font to the standard control font for the dropped-down list.
            If cb IsNot Nothing Then e.CellStyle.Font = Control.DefaultFont

            cb.DrawMode = DrawMode.OwnerDrawFixed
            ' The grid reuses its editing control across edits, so each handler is removed before
            ' being added to keep it attached once.
            RemoveHandler cb.DrawItem, AddressOf Cb_DrawItem
            AddHandler cb.DrawItem, AddressOf Cb_DrawItem
            RemoveHandler cb.DropDownClosed, AddressOf Cb_DropDownClosed
            AddHandler cb.DropDownClosed, AddressOf Cb_DropDownClosed
        End If
    End Sub

    Private Sub Cb_DrawItem(sender As Object, e As DrawItemEventArgs)
        ' A negative index means there is no item to draw, e.g. an empty list.
        If e.Index < 0 Then Return
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        Dim item = cb.Items(e.Index)
        Dim itemText = cb.GetItemText(item)
        Dim toolTipText As String = ""

        ' The tooltip text is chosen by the item's short type name, ignoring its namespace, and
        ' read through late binding; unknown types get a fixed message.
        If item.GetType().UnderlyingSystemType.Name = "ItemPayment" Then
            toolTipText = item.Name
        ElseIf item.GetType().UnderlyingSystemType.Name = "Account" Then
            toolTipText = item.FullName
        ElseIf item.GetType().UnderlyingSystemType.Name = "ItemOtherCharge" Then
            toolTipText = item.FullName
        Else
            toolTipText = "List Type not defined"
        End If

        e.DrawBackground()
        Using cbBrush As New SolidBrush(e.ForeColor)
            e.Graphics.DrawString(itemText, e.Font, cbBrush, e.Bounds)
        End Using

        ' The tooltip is shown for the focused item only while the list is open, for 2000 ms.
        If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
            If cb.DroppedDown Then
                ToolTip1.Show(toolTipText, cb, 2000)
            End If
        End If

        e.DrawFocusRectangle()

    End Sub

    ''' <summary>
    ''' Hides any tooltip left open when the list closes.
    ''' </summary>
    Private Sub Cb_DropDownClosed(sender As Object, e As EventArgs)
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        ToolTip1.Hide(cb)
    End Sub

    Private Sub LoadCurrentItems()

        If parentAppSettings.currentEntity.ProductXref IsNot Nothing AndAlso parentAppSettings.currentEntity.ProductXref.Count > 0 Then
            initializing = True
            For Each p In parentAppSettings.currentEntity.ProductXref
                Dim idx = dgvProductMap.Rows.Add
                dgvProductMap.Rows(idx).Cells(BlazeProductIdx).Value = p.BlazeValue
                ' Stored ListIDs go into the combo cells unchecked; a value absent from the
                ' column's data source raises DataError, whose handler blanks the cell.
                dgvProductMap.Rows(idx).Cells(qbInventoryAssetIdx).Value = p.QbInventoryAssetListID
                dgvProductMap.Rows(idx).Cells(qbCostOfGoodsSoldIdx).Value = p.QbCostOfGoodsSoldListID
            Next
            initializing = False
        End If

    End Sub

    Private Sub dgvProductMap_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvProductMap.RowEnter
        If initializing = False Then
            ' A new row gets empty ListIDs in both account cells when the user enters it.
            If dgvProductMap.Rows(e.RowIndex).IsNewRow Then
                dgvProductMap.Rows(e.RowIndex).Cells(qbInventoryAssetIdx).Value = ""
                dgvProductMap.Rows(e.RowIndex).Cells(qbCostOfGoodsSoldIdx).Value = ""
            End If
        End If
    End Sub

    Private Sub dgvProductMap_RowValidating(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvProductMap.RowValidating
        If initializing = False Then
            If dgvProductMap.Rows(e.RowIndex).IsNewRow = False Then
                Dim blz As String = dgvProductMap.Rows(e.RowIndex).Cells(BlazeProductIdx).FormattedValue.ToString.Trim.ToUpper

                ' A row with neither account chosen passes; a row with exactly one chosen is
                ' rejected and the cursor moves to the missing account.
                If Not (dgvProductMap.Rows(e.RowIndex).Cells(qbInventoryAssetIdx).FormattedValue = "<Not Selected>" And dgvProductMap.Rows(e.RowIndex).Cells(qbCostOfGoodsSoldIdx).FormattedValue = "<Not Selected>") Then
                    If (dgvProductMap.Rows(e.RowIndex).Cells(qbInventoryAssetIdx).FormattedValue = "<Not Selected>" Or dgvProductMap.Rows(e.RowIndex).Cells(qbCostOfGoodsSoldIdx).FormattedValue = "<Not Selected>") Then
                        MessageBox.Show("QuickBooks Inventory Asset and Cost of Goods Sold accounts must be selected")
                        e.Cancel = True
                        If dgvProductMap.Rows(e.RowIndex).Cells(qbInventoryAssetIdx).FormattedValue = "<Not Selected>" Then
                            dgvProductMap.CurrentCell = dgvProductMap.Rows(e.RowIndex).Cells(qbInventoryAssetIdx)
                            dgvProductMap.BeginEdit(True)
                        Else
                            dgvProductMap.CurrentCell = dgvProductMap.Rows(e.RowIndex).Cells(qbCostOfGoodsSoldIdx)
                            dgvProductMap.BeginEdit(True)
                        End If
                    End If
                End If

                Dim rowIdx As Integer = 0
                ' rowIdx tracks position so the row being validated is not compared with itself in
                ' the duplicate check.
                For Each row As DataGridViewRow In dgvProductMap.Rows
                    If row.IsNewRow = False And e.RowIndex <> rowIdx Then
                        If row.Cells(BlazeProductIdx).FormattedValue.ToString.Trim.ToUpper = blz Then
                            MessageBox.Show("The Blaze Product '" & row.Cells(BlazeProductIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                            dgvProductMap.CurrentCell = dgvProductMap.Rows(e.RowIndex).Cells(BlazeProductIdx)
                            dgvProductMap.BeginEdit(True)
                            ' Cancelling keeps focus on the row until its product name is unique.
                            e.Cancel = True
                        End If
                    End If
                    rowIdx += 1
                Next
            End If
        End If
    End Sub

    Private Sub dgvProductMap_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvProductMap.RowValidated
        If initializing = False Then
            ' The whole list is rebuilt from the grid each time a row is left, so the entity
            ' always reflects every accepted row.
            Dim newList As New List(Of AppClassHelper.ProductXref)
            For Each row As DataGridViewRow In dgvProductMap.Rows
                If Not row.IsNewRow Then
                    Dim pr As New AppClassHelper.ProductXref
                    pr.BlazeValue = If(row.Cells(BlazeProductIdx).Value, "").ToString.Trim
                    pr.QbInventoryAssetListID = row.Cells(qbInventoryAssetIdx).Value.ToString
                    pr.QbCostOfGoodsSoldListID = row.Cells(qbCostOfGoodsSoldIdx).Value.ToString
                    newList.Add(pr)
                End If
            Next

            If newList.Count > 1 Then newList.Sort(Function(x As AppClassHelper.ProductXref, y As AppClassHelper.ProductXref) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
            parentAppSettings.currentEntity.ProductXref = newList
        End If
    End Sub

    Private Function ValidateGrid() As Boolean
        Dim isGoodGrid As Boolean = True

        ' Stricter than RowValidating: any row missing either account fails, and the loop stops at
        ' the first bad row.
        For rowIdx As Integer = 0 To dgvProductMap.Rows.Count - 1
            Dim row = dgvProductMap.Rows(rowIdx)
            If row.IsNewRow = False Then
                Dim blz As String = row.Cells(BlazeProductIdx).FormattedValue.ToString.Trim.ToUpper

                If dgvProductMap.Rows(rowIdx).Cells(qbInventoryAssetIdx).FormattedValue = "<Not Selected>" Or dgvProductMap.Rows(rowIdx).Cells(qbCostOfGoodsSoldIdx).FormattedValue = "<Not Selected>" Then
                    MessageBox.Show("QuickBooks Inventory Asset and Cost of Goods Sold accounts must be selected")
                    isGoodGrid = False
                    If dgvProductMap.Rows(rowIdx).Cells(qbInventoryAssetIdx).FormattedValue = "<Not Selected>" Then
                        dgvProductMap.CurrentCell = dgvProductMap.Rows(rowIdx).Cells(qbInventoryAssetIdx)
                        dgvProductMap.BeginEdit(True)
                    Else
                        dgvProductMap.CurrentCell = dgvProductMap.Rows(rowIdx).Cells(qbCostOfGoodsSoldIdx)
                        dgvProductMap.BeginEdit(True)
                    End If
                End If

                Dim idx2 As Integer = 0
                For Each row2 As DataGridViewRow In dgvProductMap.Rows
                    ' Each row is compared with every other non-new row; the first duplicate ends
                    ' the inner loop.
                    If row2.IsNewRow = False And rowIdx <> idx2 Then
                        If row2.Cells(BlazeProductIdx).FormattedValue.ToString.Trim.ToUpper = blz Then
                            MessageBox.Show("The Blaze Product '" & row2.Cells(BlazeProductIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                            isGoodGrid = False
                            dgvProductMap.CurrentCell = dgvProductMap.Rows(rowIdx).Cells(BlazeProductIdx)
                            dgvProductMap.BeginEdit(True)
                            Exit For
                        End If
                    End If
                    idx2 += 1
                Next

                If isGoodGrid = False Then
                    Exit For
                End If
            End If
        Next

        Return isGoodGrid
    End Function

    Private Sub dgvProductMap_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvProductMap.RowsRemoved
        ' The form shrinks 22 pixels per removal while at least one row remains, matching the
        ' growth in RowsAdded.
        If dgvProductMap.Rows.Count >= 1 Then
            Me.Height = Me.Height - 22
        End If
    End Sub

    Private Sub dgvProductMap_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles dgvProductMap.RowsAdded
        ' The first row does not grow the form; each row after it adds 22 pixels, e.g. going from
        ' one row to two makes the form 22 pixels taller.
        If dgvProductMap.Rows.Count > 1 Then
            Me.Height = Me.Height + 22
        End If
    End Sub

    Private Sub dgvProductMap_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvProductMap.DataError
        ' Any value the grid cannot format or parse, such as a ListID missing from the account
        ' list, is replaced with an empty string.
        dgvProductMap.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
    End Sub
End Class
