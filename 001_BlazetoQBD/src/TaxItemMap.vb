''' <summary>
''' Lets the user map tax names to QuickBooks sales tax items in a grid, and saves the mappings onto
''' the current entity in the shared settings tree. LoadSettings must run first. It builds the three
''' grid columns and the QuickBooks item dropdown, adds the entity's saved mappings, and then adds
''' any of a fixed set of tax names that is not already in the grid. The initializing flag is raised
''' around programmatic row inserts so the grid's row handlers ignore them. Each row is checked as
''' the user leaves it, and the whole grid is checked again on Update, which writes a sorted mapping
''' list and closes the form.
''' </summary>
Public Class TaxItemMap

    ''' <summary>
    ''' Settings tree passed to LoadSettings; it holds the cached QuickBooks item list, the entity
    ''' QB file combo and the current entity whose TaxItemXref is read and written.
    ''' </summary>
    Private parentAppSettings As AppSettingsTree
    Private blazeDataSource As BlazeData
    Private blazeTaxItemXRefList As List(Of BlazeXref)
    ''' <summary>
    ''' Column positions found by name in SetupTaxItemMapXrefGrid; every cell access uses them, so
    ''' they must be set before any row is read or added.
    ''' </summary>
    Private includeItemIdx As Integer
    Private blazeTaxItemIdx As Integer
    Private qbTaxItemIdx As Integer
    ''' <summary>
    ''' True while code adds rows; the grid handlers that check it return at once while it is set.
    ''' </summary>
    Private initializing As Boolean

    ''' <summary>
    ''' The order matters. Columns must exist before LoadCurrentItems fills cells by index.
    ''' SourceList runs after the saved rows so its duplicate check sees them and adds only the
    ''' missing names.
    ''' </summary>
    Friend Sub LoadSettings(ByVal appSettings As AppSettingsTree)
        parentAppSettings = appSettings
        SetupTaxItemMapXrefGrid()
        LoadCurrentItems()
        SourceList()
    End Sub

    Private Sub btnSelectSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectSource.Click
        Dim sourceItemList As New List(Of String)
        Try
            'get possible list of values from BLAZE
            blazeDataSource = New BlazeData()

            Dim availableTaxNames As New List(Of String)
            availableTaxNames.Add(blazeDataSource.TaxesDescriptionName)
            availableTaxNames.Add(blazeDataSource.TaxesRateName)
            availableTaxNames.Add(blazeDataSource.TaxesIncludedName)

        Catch ex As Exception
            MessageBox.Show("Exception Error: " + ex.Message, "Exception Error", MessageBoxButtons.OK)
            sourceItemList = New List(Of String) ' - no need to delare as list declared above
        End Try

        'Add values loaded from source to the grid
        If sourceItemList.Count > 0 Then
            Dim ItemFound As Boolean = False
            ' Each candidate is compared, trimmed and upper-cased, against every committed row, so
            ' "state " matches an existing "State" and is skipped; this relies on each committed
            ' row holding a non-null Blaze tax value.
            For Each Item As String In sourceItemList
                'only if doesn't already exist
                ItemFound = False
                For Each gridRow As DataGridViewRow In dgvTaxItemMap.Rows
                    If Not gridRow.IsNewRow Then
                        If gridRow.Cells(blazeTaxItemIdx).Value.ToString.ToUpper.Trim = Item.ToUpper.Trim Then
                            ItemFound = True
                        End If
                    End If
                Next
                If Not ItemFound Then
                    ' The flag is raised only for the insert and fill, so the grid handlers ignore
                    ' events raised while the row is set up.
                    initializing = True
                    Dim newRowIdx As Integer = dgvTaxItemMap.Rows.Add()
                    dgvTaxItemMap.Rows(newRowIdx).Cells(blazeTaxItemIdx).Value = Item
                    ' A blank QB value matches the ListID of the "<Not Selected>" dropdown entry,
                    ' so the new row shows that entry.
                    dgvTaxItemMap.Rows(newRowIdx).Cells(qbTaxItemIdx).Value = ""
                    initializing = False
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Seeds the grid with six fixed tax names, skipping any name already present when case and
    ''' surrounding spaces are ignored, so reopening the form adds no duplicate rows. For example,
    ''' saved rows "City" and "state" leave only County, Federal, AL Excise and NAL Excise to add,
    ''' giving six rows.
    ''' </summary>
    Private Sub SourceList()
        Dim taxNames As New List(Of String)
        taxNames.Add("City")
        taxNames.Add("State")
        taxNames.Add("County")
        taxNames.Add("Federal")
        taxNames.Add("AL Excise")
        taxNames.Add("NAL Excise")

        Dim ItemFound As Boolean = False
        For Each Item As String In taxNames
            'only if doesn't already exist
            ItemFound = False
            For Each gridRow As DataGridViewRow In dgvTaxItemMap.Rows
                If Not gridRow.IsNewRow Then
                    If gridRow.Cells(blazeTaxItemIdx).Value.ToString.ToUpper.Trim = Item.ToUpper.Trim Then
                        ItemFound = True
                    End If
                End If
            Next
            If Not ItemFound Then
                initializing = True
                Dim newRowIdx As Integer = dgvTaxItemMap.Rows.Add()
                dgvTaxItemMap.Rows(newRowIdx).Cells(blazeTaxItemIdx).Value = Item
                dgvTaxItemMap.Rows(newRowIdx).Cells(qbTaxItemIdx).Value = ""
                initializing = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' When ValidateGrid returns False nothing is saved and the form stays open, with focus on the
    ''' cell it flagged.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        If ValidateGrid() Then
            'reorder the items alphabetically
            Dim itemXrefList As New List(Of BlazeXref)
            For Each gridRow As DataGridViewRow In dgvTaxItemMap.Rows
                If Not gridRow.IsNewRow Then
                    Dim blazeTaxItem As New BlazeXref
                    ' A checked Include cell gives True; any other cell value gives False.
                    If gridRow.Cells(includeItemIdx).Value = True Then
                        blazeTaxItem.Include = True
                    Else
                        blazeTaxItem.Include = False
                    End If
                    ' The tax name is stored trimmed; the QB value is stored as the combo's
                    ' ListID, not its display name.
                    blazeTaxItem.BlazeValue = gridRow.Cells(blazeTaxItemIdx).Value.ToString.Trim
                    blazeTaxItem.QBListID = gridRow.Cells(qbTaxItemIdx).Value.ToString
                    itemXrefList.Add(blazeTaxItem)
                End If
            Next

            ' The sort upper-cases both names, so case is ignored: "state", "City" and "AL Excise"
            ' are saved as AL Excise, City, state.
            If itemXrefList.Count > 1 Then
                itemXrefList.Sort(Function(x, y) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
            End If

            'Save the profile data
            parentAppSettings.currentEntity.TaxItemXref = itemXrefList

            Me.Close()
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub TaxItemMap_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If blazeDataSource IsNot Nothing Then
            'currently BLAZE has no disconnect
        End If
    End Sub

    ''' <summary>
    ''' Builds the grid columns and binds the QB dropdown to the item list cached on the settings
    ''' tree, fetching that list only when the cache is empty.
    ''' </summary>
    Private Sub SetupTaxItemMapXrefGrid()
        'QB Driver Fix
        Dim blankTaxItem As New QBSDKHelperV2.QBSDKHelper.ItemOtherCharge
        ' Cells set elsewhere to this ListID show "<Not Selected>" through the combo's
        ' ValueMember.
        blankTaxItem.ListID = ""
        blankTaxItem.Name = "<Not Selected>"

        ' The list lives on the settings tree, so it persists across openings. Once filled, which
        ' includes the blank entry added below, the Count = 0 block is skipped and no second blank
        ' is inserted.
        If parentAppSettings.qbSalesTaxItemList Is Nothing Then
            parentAppSettings.qbSalesTaxItemList = New List(Of QBSDKHelperV2.QBSDKHelper.ItemOtherCharge)
        End If

        'Populate Dropdown list
        If parentAppSettings.qbSalesTaxItemList.Count = 0 Then
            ' Items are fetched only when an entity QB file is selected; otherwise the list stays
            ' empty.
            If Not String.IsNullOrEmpty(parentAppSettings.cmbEntityQBFile.SelectedValue) Then
                parentAppSettings.qbSalesTaxItemList = AppMethodHelper.GetItemOtherChargeList(QBSDKHelperV2.QBSDKHelper.ActiveStatus.ActiveOnly)
            End If
            ' With no items, the blank entry is still inserted, leaving a list of just "<Not
            ' Selected>".
            parentAppSettings.qbSalesTaxItemList.Sort(Function(x, y) x.Name.CompareTo(y.Name))
            'QB Driver fix
            parentAppSettings.qbSalesTaxItemList.Insert(0, blankTaxItem)
        End If

        'Every time we entry the form from the menu it will re-initialize
        blazeTaxItemXRefList = New List(Of BlazeXref)
        ' User row adding must stay on for the Rows(0) placeholder used below to exist.
        dgvTaxItemMap.AllowUserToAddRows = True
        dgvTaxItemMap.AllowUserToDeleteRows = True
        CommonMethod.InsertGridCheckboxColumn(dgvTaxItemMap, 0, "Include", "Include", False, True, 10, "Fill", "", True)
        CommonMethod.InsertGridTextColumn(dgvTaxItemMap, 1, "Blaze Tax", "BlazeTax", False, True, 200, "Cell", "", True, "")
        CommonMethod.InsertGridComboBoxColumn(dgvTaxItemMap, 2, "QB Tax Item", "QBTaxItem", False, True, 30, "Fill", "", False)
        ' Finding the indices by column name keeps later code independent of the insert positions
        ' given above.
        includeItemIdx = dgvTaxItemMap.Columns.IndexOf(dgvTaxItemMap.Columns("Include"))
        blazeTaxItemIdx = dgvTaxItemMap.Columns.IndexOf(dgvTaxItemMap.Columns("Blaze Tax"))
        qbTaxItemIdx = dgvTaxItemMap.Columns.IndexOf(dgvTaxItemMap.Columns("QB Tax Item"))
        ' Cells store the item's ListID while showing its Name, so saving and validation work on
        ' ListIDs.
        CType(dgvTaxItemMap.Columns(qbTaxItemIdx), DataGridViewComboBoxColumn).DisplayMember = "Name"
        CType(dgvTaxItemMap.Columns(qbTaxItemIdx), DataGridViewComboBoxColumn).ValueMember = "ListID"
        CType(dgvTaxItemMap.Columns(qbTaxItemIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbSalesTaxItemList

        initializing = True
        'populate grid from values loaded from XML file
        If blazeTaxItemXRefList IsNot Nothing AndAlso blazeTaxItemXRefList.Count > 0 Then
            For Each taxItemXref As BlazeXref In blazeTaxItemXRefList
                Dim newRowIdx As Integer = dgvTaxItemMap.Rows.Add()
                dgvTaxItemMap.Rows(newRowIdx).Cells(blazeTaxItemIdx).Value = taxItemXref.BlazeValue
                If String.IsNullOrEmpty(taxItemXref.QBListID) Then
                    dgvTaxItemMap.Rows(newRowIdx).Cells(qbTaxItemIdx).Value = blankTaxItem.ListID
                Else
                    Dim qbItem = From p In parentAppSettings.qbSalesTaxItemList Where p.ListID = taxItemXref.QBListID
                    If qbItem.Count = 1 Then
                        dgvTaxItemMap.Rows(newRowIdx).Cells(qbTaxItemIdx).Value = qbItem.Single.ListID
                    Else
                        dgvTaxItemMap.Rows(newRowIdx).Cells(qbTaxItemIdx).Value = blankTaxItem.ListID
                    End If
                End If
            Next
        Else 'set new row value to "<Not Selected>"
            ' No rows have been added yet and user row adding is on, so Rows(0) is the placeholder
            ' new row; its QB cell is preset to the blank entry.
            dgvTaxItemMap.Rows(0).Cells(qbTaxItemIdx).Value = blankTaxItem.ListID
        End If
        initializing = False

        dgvTaxItemMap.ClearSelection() 'deselectes first row
    End Sub

    ''' <summary>
    ''' Adds one row per saved mapping, in saved order, with its Include flag, tax name and ListID
    ''' as stored; no duplicate check is done here. A ListID missing from the dropdown list surfaces
    ''' through the DataError handler, which blanks that cell.
    ''' </summary>
    Private Sub LoadCurrentItems()
        'Load items from XML
        If parentAppSettings.currentEntity.TaxItemXref IsNot Nothing Then
            If parentAppSettings.currentEntity.TaxItemXref.Count > 0 Then
                initializing = True
                For Each savedTaxItem As BlazeXref In parentAppSettings.currentEntity.TaxItemXref
                    Dim newRowIdx As Integer = dgvTaxItemMap.Rows.Add()
                    If savedTaxItem.Include Then
                        dgvTaxItemMap.Rows(newRowIdx).Cells(includeItemIdx).Value = True
                    Else
                        dgvTaxItemMap.Rows(newRowIdx).Cells(includeItemIdx).Value = False
                    End If
                    dgvTaxItemMap.Rows(newRowIdx).Cells(blazeTaxItemIdx).Value = savedTaxItem.BlazeValue
                    dgvTaxItemMap.Rows(newRowIdx).Cells(qbTaxItemIdx).Value = savedTaxItem.QBListID
                Next
                initializing = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the user moves onto the placeholder row, its QB cell is preset to blank so the dropdown
    ''' starts on "&lt;Not Selected&gt;".
    ''' </summary>
    Private Sub dgvTaxItemMap_RowEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTaxItemMap.RowEnter
        'when tabbing through grid a row set to empty
        If initializing Then Return
        If dgvTaxItemMap.Rows(e.RowIndex).IsNewRow Then
            dgvTaxItemMap.Rows(e.RowIndex).Cells(qbTaxItemIdx).Value = ""
        End If
    End Sub

    ''' <summary>
    ''' Checks each row as the user leaves it. Cancelling keeps focus on the row and reopens its tax
    ''' name cell for editing.
    ''' </summary>
    Private Sub dgvTaxItemMap_RowValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvTaxItemMap.RowValidating
        'Data fields cannot be blank or duplicated
        If initializing Then Return
        'note: new row is always "" so check a number of times the new row is processed
        If dgvTaxItemMap.Rows(e.RowIndex).IsNewRow Then Return
        'blank or duplicate items in header row
        'gets the old values - but only if cell is dataValid
        Dim dataFieldValue As String = dgvTaxItemMap.Rows(e.RowIndex).Cells(blazeTaxItemIdx).FormattedValue.ToString.Trim.ToUpper
        If String.IsNullOrEmpty(dataFieldValue) Then
            MessageBox.Show("The blaze Tax cannot be blank")
            dgvTaxItemMap.CurrentCell = dgvTaxItemMap.Rows(e.RowIndex).Cells(blazeTaxItemIdx)
            dgvTaxItemMap.BeginEdit(True)
            e.Cancel = True
            Return
        End If
        'duplicated Entry
        Dim loopIdx As Integer = 0
        ' Compares against every other committed row, using loopIdx to skip the row being
        ' validated. Each matching row shows its own message, and one match is enough to cancel.
        For Each gridRow As DataGridViewRow In dgvTaxItemMap.Rows
            If Not gridRow.IsNewRow And Not e.RowIndex = loopIdx Then
                If gridRow.Cells(blazeTaxItemIdx).FormattedValue.ToString.Trim.ToUpper = dataFieldValue Then
                    MessageBox.Show("The Blaze Tax '" & gridRow.Cells(blazeTaxItemIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                    dgvTaxItemMap.CurrentCell = dgvTaxItemMap.Rows(e.RowIndex).Cells(blazeTaxItemIdx)
                    dgvTaxItemMap.BeginEdit(True)
                    e.Cancel = True
                End If
            End If
            loopIdx += 1
        Next
    End Sub

    ''' <summary>
    ''' Fires only after RowValidating lets the row go, and returns at once while rows are added by
    ''' code.
    ''' </summary>
    Private Sub dgvTaxItemMap_RowValidated(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTaxItemMap.RowValidated
        'upddate is handled in the update everything (if not initalizing so current passes validation)
        If initializing Then Return
        'reorder the items alphabetically
        Dim itemXrefList As New List(Of BlazeXref)
        For Each gridRow As DataGridViewRow In dgvTaxItemMap.Rows
            If Not gridRow.IsNewRow Then
                Dim blazeTaxItem As New BlazeXref
                blazeTaxItem.BlazeValue = gridRow.Cells(blazeTaxItemIdx).Value.ToString.Trim
                blazeTaxItem.QBListID = gridRow.Cells(qbTaxItemIdx).Value.ToString
                itemXrefList.Add(blazeTaxItem)
            End If
        Next
        If itemXrefList.Count > 1 Then
            itemXrefList.Sort(Function(x, y) x.BlazeValue.ToUpper.CompareTo(y.BlazeValue.ToUpper))
        End If
    End Sub

    ''' <summary>
    ''' Checks the whole grid for Update. It stops at the first blank or duplicate tax name and
    ''' returns False. A blank QB item only sets a flag, which leads to a Yes/No prompt after the
    ''' scan.
    ''' </summary>
    Private Function ValidateGrid() As Boolean
        'Data fields cannot be blank or duplicated
        Dim validGrid As Boolean = True
        Dim QBItemEntered As Boolean = True

        For rowIdx As Integer = 0 To dgvTaxItemMap.Rows.Count - 1
            Dim gridRow As DataGridViewRow = dgvTaxItemMap.Rows(rowIdx)
            If Not gridRow.IsNewRow Then
                ' The tax name is read from FormattedValue. The QB item is read from Value,
                ' because the combo's formatted value is the display name rather than the ListID.
                Dim dataFieldValue As String = gridRow.Cells(blazeTaxItemIdx).FormattedValue.ToString.Trim.ToUpper
                Dim qbItemValue As String = ""
                If gridRow.Cells(qbTaxItemIdx).Value IsNot Nothing Then 'the first time determines a blank cell is null on entry
                    qbItemValue = gridRow.Cells(qbTaxItemIdx).Value.ToString.Trim.ToUpper
                End If
                ' A blank QB item only flags a warning and the scan goes on. A blank tax name stops
                ' it.
                If String.IsNullOrEmpty(dataFieldValue) Or String.IsNullOrEmpty(qbItemValue) Then
                    ' A row left on "<Not Selected>" counts as a missing QB item here, because
                    ' that entry's ListID is blank.
                    If String.IsNullOrEmpty(dataFieldValue) Then
                        MessageBox.Show("The blaze Tax Item cannot be blank")
                        dgvTaxItemMap.CurrentCell = dgvTaxItemMap.Rows(rowIdx).Cells(blazeTaxItemIdx)
                        dgvTaxItemMap.BeginEdit(True)
                        validGrid = False
                        ' Leaves the row loop at once, so later rows are not checked.
                        Exit For
                    Else
                        QBItemEntered = False
                    End If
                End If
                'duplicated Entry
                Dim loopIdx As Integer = 0
                ' The inner scan skips the current row by position. Exit For here ends only this
                ' inner loop; the check after it then ends the outer loop.
                For Each secondGridRow As DataGridViewRow In dgvTaxItemMap.Rows
                    If Not secondGridRow.IsNewRow And Not rowIdx = loopIdx Then
                        If secondGridRow.Cells(blazeTaxItemIdx).FormattedValue.ToString.Trim.ToUpper = dataFieldValue Then
                            MessageBox.Show("The blaze Tax '" & secondGridRow.Cells(blazeTaxItemIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                            validGrid = False
                            dgvTaxItemMap.CurrentCell = dgvTaxItemMap.Rows(rowIdx).Cells(blazeTaxItemIdx)
                            dgvTaxItemMap.BeginEdit(True)
                            Exit For
                        End If
                    End If
                    loopIdx += 1
                Next
                If Not validGrid Then Exit For
            End If
        Next
        ' Example: rows City, with a QB item, and State, left on "<Not Selected>", with distinct
        ' names. The prompt is shown; Yes returns True and No returns False. If a blank QB row was
        ' scanned before a later row failed, the prompt still appears, and Yes leaves the result
        ' False.
        If Not QBItemEntered Then
            If MessageBox.Show("Not all items have a QB Tax Item Selected" & vbLf & vbLf & "Are all entries correct?", "Entry Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                validGrid = False
            End If
        End If
        Return validGrid
    End Function

    ''' <summary>
    ''' Handling DataError keeps the grid's default error dialog from appearing. The cell at fault,
    ''' such as a combo cell whose ListID is not in the dropdown list, is blanked so it shows
    ''' "&lt;Not Selected&gt;".
    ''' </summary>
    Private Sub dgvTaxItemMap_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvTaxItemMap.DataError
        dgvTaxItemMap.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
    End Sub

End Class
