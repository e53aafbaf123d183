Imports System.IO
Imports Blaze_to_QBD

''' <summary>File &gt; Settings: the General, QB Files and Entity panels and the three maps.</summary>
Public Class SettingsTests

    ''' <summary>
    ''' The relative path under which the sample stores its company file. Tests compare it exactly
    ''' as stored, while the entity panel's status label shows only the file name.
    ''' </summary>
    Private Const GreenLeafFile As String = "../qb/GreenLeaf.qbw.xml"

    ''' <summary>Opens the settings window on the panel of the given tree node.</summary>
    Private Shared Function OpenSettings(panel As String) As AppSettingsTree
        AppMethodHelper.EstablishFoldersAndFiles()
        Dim frm As New AppSettingsTree
        frm.Show()
        ' The panels are the child nodes of the first root node. Single fails if no node or more
        ' than one carries the given text, so renaming a node breaks these tests here.
        frm.tvSettings.SelectedNode = frm.tvSettings.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = panel)
        Return frm
    End Function

    Private Shared Function Stored(root As String) As AppClassHelper.AppSettings
        ' Loads a fresh AppSettings from the shared folder under the sample root on every call, so
        ' assertions see what was written to disk rather than the open form's state.
        Return New AppClassHelper.AppSettings(Path.Combine(root, "shared"))
    End Function

    Private Shared Function Entity(root As String, name As String) As AppClassHelper.BlazeEntity
        ' Single fails on a missing or duplicated entity name.
        Return Stored(root).BlazeEntitySettings.Single(Function(be) be.EntityName = name)
    End Function

    <Fact>
    Public Sub GeneralSaveKeepsTheOptionsAndUpdateMovesTheSettingsToAnotherFolder()
        Dim root As String = NewSample()
        Using frm = OpenSettings("General")
            frm.txtLogRetention.Text = "45"
            frm.cbTrxLogging.Checked = False
            ' The assertions below read the saved retention and logging options only after the
            ' form has been disposed.
            frm.btnSave.PerformClick()
        End Using
        Assert.Equal(45, Stored(root).LogFileRetention)
        Assert.False(Stored(root).TrxLogging)

        Dim other As String = Path.Combine(root, "other")
        Using frm = OpenSettings("General")
            frm.txtSharedFolder.Text = other
            ' After the update, the app's CommonDataFolder points to the new folder. The entity
            ' and the retention saved above load from there, and a Logs folder exists in it.
            frm.btnUpdate.PerformClick()
        End Using
        Assert.Equal(other, Blaze_to_QBD.My.MySettings.Default.CommonDataFolder)
        Dim moved As New AppClassHelper.AppSettings(other)
        Assert.Equal("Green Leaf Main", moved.BlazeEntitySettings.Single().EntityName)
        Assert.Equal(45, moved.LogFileRetention)
        Assert.True(Directory.Exists(Path.Combine(other, "Logs")))
    End Sub

    <Fact>
    Public Sub QBFilesConnectSaveChooseAndRemove()
        Dim root As String = NewSample()
        ' The path the desktop connection is expected to report comes from this environment
        ' variable rather than from a constant.
        Dim openFile As String = Environment.GetEnvironmentVariable("QB_OPEN_COMPANY_FILE")
        Using frm = OpenSettings("QB Files")
            ' Connecting fills in the company name, path and version of the open company file.
            frm.btnQBDesktop.PerformClick()
            Assert.Equal("Green Leaf Dispensary", frm.txtQBCompanyName.Text)
            Assert.Equal(openFile, frm.txtQBPathOrRealm.Text)
            Assert.Equal("QuickBooks Desktop Pro 2024 (stand-in)", frm.txtQBVersion.Text)
            frm.btnSaveQBFiles.PerformClick()
            ' After saving, the stored list holds the sample file and the connected one. The paths
            ' are sorted, so the expected pair must list the relative sample path first.
            Assert.Equal({GreenLeafFile, openFile}, Stored(root).QBFileInfoList.Select(Function(q) q.QBPathOrRealm).OrderBy(Function(p) p))

            ' The connected file's index in the list is found by its path. Selecting it must raise
            ' no message and must load its path into the box.
            Dim said = Answering(Sub() frm.lbQBFiles.SelectedIndex = frm.lbQBFiles.Items.Cast(Of AppClassHelper.QBFileInfo).ToList().FindIndex(Function(q) q.QBPathOrRealm = openFile))
            Assert.Empty(said)
            Assert.Equal(openFile, frm.txtQBPathOrRealm.Text)
            ' Deleting the selected file leaves only the sample entry stored.
            frm.btnDelete.PerformClick()
        End Using
        Assert.Equal(GreenLeafFile, Stored(root).QBFileInfoList.Single().QBPathOrRealm)
    End Sub

    <Fact>
    Public Sub SavingAQBFileChecksTheSharedFolderAndTheLogRetention()
        Dim root As String = NewSample()
        Using frm = OpenSettings("QB Files")
            frm.btnQBDesktop.PerformClick()
            frm.txtSharedFolder.Text = ""
            frm.txtLogRetention.Text = "0"
            Dim said = Answering(Sub() frm.btnSaveQBFiles.PerformClick())
            ' Both issues come in one message: a heading, a blank line, then one line per issue,
            ' all separated by vbLf.
            Assert.Equal("Please correct the following validation issues:" & vbLf & vbLf & "Shared Folder cannot be blank." & vbLf & "Log Retention Days must be greater than zero.", said.Single())

            ' A folder that does not exist fails as an invalid name, and a fraction fails as not a
            ' positive integer. EndsWith skips the same heading as before.
            frm.txtSharedFolder.Text = Path.Combine(root, "nowhere")
            frm.txtLogRetention.Text = "1.5"
            said = Answering(Sub() frm.btnSaveQBFiles.PerformClick())
            Assert.EndsWith("Shared Folder name is invalid." & vbLf & "Log Retention Days must be a positive integer.", said.Single())
        End Using
        ' Neither refused save added the connected file.
        Assert.Single(Stored(root).QBFileInfoList)
    End Sub

    <Fact>
    Public Sub ChoosingAnEntityShowsItsSettingsFromItsCompanyFile()
        NewSample()
        Using frm = OpenSettings("Entity")
            ' Selecting the first entity loads its stored settings and the lists from its company
            ' file into the panel.
            frm.lbEntity.SelectedIndex = 0
            Assert.Equal("greenleaf-main", frm.txtShopKey.Text)
            Assert.Equal(GreenLeafFile, frm.cmbEntityQBFile.SelectedValue)
            Assert.Equal("GreenLeaf.qbw.xml", frm.lblQBFileStatus.Text)
            Assert.Equal("Blaze Daily Sales", frm.cmbSalesRecCustomer.Text)
            Assert.Equal("Round Up", frm.cmbRoundUpItem.Text)
            Assert.Equal("Completed Date", frm.cmbBillDate.Text)
            Assert.Equal(#12/12/2026#, frm.dtReceiptLastProcessed.Value)
            Assert.True(frm.cbSeparateTax.Checked)
            ' Each combo holds its own list: the active entries of its kind after "<Not Selected>".
            Assert.Equal({"<Not Selected>", "Adult", "Medical", "Retail"}, frm.cmbQBClass.Items.Cast(Of Object).Select(Function(c) CStr(c.FullName)))
            Assert.Equal({"<Not Selected>", "Accounts Payable"}, frm.cmbBillAPAccount.Items.Cast(Of Object).Select(Function(c) CStr(c.FullName)))
            ' Separate lists matter because WinForms combo boxes bound to one list share its
            ' current position, so choosing in one would change the other.
            Assert.NotSame(frm.cmbTipsItem.DataSource, frm.cmbAdjItem.DataSource)
        End Using
    End Sub

    <Fact>
    Public Sub EntityUpdateSavesEveryOption()
        Dim root As String = NewSample()
        Using frm = OpenSettings("Entity")
            frm.lbEntity.SelectedIndex = 0
            frm.cmbQBClass.SelectedValue = "80000032-1700000000"
            frm.cbShowDiscount.Checked = True
            frm.cmbDiscountItem.SelectedValue = "80000070-1700000000"
            frm.cbShowReturn.Checked = True
            frm.cmbReturnItem.SelectedValue = "8000004B-1700000000"
            ' Turning round-up off clears its stored item, which is checked below as an empty
            ' string even though the sample had one.
            frm.cbRoundUp.Checked = False
            frm.cbSeparateTax.Checked = False
            frm.cbExciseInCOGS.Checked = True
            frm.cbBreakoutAdultMedical.Checked = True
            frm.cmbGroupAdultMedicalBy.SelectedItem = "Class"
            frm.cmbGroupMedicalThirdParty.SelectedItem = "Standalone"
            frm.cmbTipsItem.SelectedValue = "80000048-1700000000"
            frm.dtReceiptLastProcessed.Value = #12/14/2026#
            frm.cmbBillDate.SelectedItem = "Delivery Date"
            frm.cbAlwaysUsePONo.Checked = True
            frm.cmbBillOverrideAccount.SelectedValue = "80000003-1700000000"
            frm.cmbBillFeesAccount.SelectedValue = "8000000C-1700000000"
            ' An update with every option valid raises no message.
            Assert.Empty(Answering(Sub() frm.btnEntityAddUpdate.PerformClick()))
        End Using
        Dim be = Entity(root, "Green Leaf Main")
        Assert.Equal("80000032-1700000000", be.QBClassID)
        Assert.True(be.ShowDiscount)
        Assert.Equal("80000070-1700000000", be.QBDiscountItemID)
        Assert.True(be.ShowReturn)
        Assert.Equal("8000004B-1700000000", be.QBReturnItemID)
        Assert.False(be.ShowRoundUp)
        Assert.Equal("", be.QbRoundUpItemID)
        Assert.False(be.SeparateTax)
        Assert.True(be.ExciseInCOGS)
        Assert.True(be.BreakoutAdultMedical)
        Assert.Equal("Class", be.GroupAdultMedicalBy)
        Assert.Equal("Standalone", be.GroupMedicalThirdPartyBy)
        Assert.Equal("80000048-1700000000", be.QbTipsItemID)
        Assert.Equal(#12/14/2026#, be.ReceiptLastProcessed)
        Assert.Equal("Delivery Date", be.BillDate)
        Assert.True(be.AlwaysUsePONo)
        Assert.Equal("80000003-1700000000", be.QBBillOverrideAccountID)
        Assert.Equal("8000000C-1700000000", be.QbBillFeesAccountID)
        ' What the window does not change stays: the maps and the product map's parent accounts.
        Assert.Equal(2, be.PaymentItemXref.Count)
        Assert.Equal("80000003-1700000000", be.QBInvAdjustInvAssetAccountID)
    End Sub

    <Fact>
    Public Sub EntityRemoveAndClear()
        Dim root As String = NewSample()
        ' The copy is read from disk separately, so editing it leaves the sample entity untouched.
        ' A new Id keeps the two entities apart, and inserting at index 0 lists the copy first.
        ChangeSettings(root, Sub(settings)
                                 Dim copy As New AppClassHelper.AppSettings(Path.Combine(root, "shared"))
                                 Dim east = copy.BlazeEntitySettings(0)
                                 east.Id = Guid.NewGuid()
                                 east.EntityName = "Green Leaf East"
                                 east.QBFullFileName = Nothing
                                 ' Gives the remaining entity an inventory adjustment date, which
                                 ' is checked after the delete.
                                 settings.BlazeEntitySettings(0).InvAdjustLastProcessed = #12/1/2026#
                                 settings.BlazeEntitySettings.Insert(0, east)
                             End Sub)
        Using frm = OpenSettings("Entity")
            frm.lbEntity.SelectedIndex = 1
            ' An entity with no company file shows none, after one that has a file.
            frm.lbEntity.SelectedIndex = 0
            Assert.Equal("Green Leaf East", frm.txtEntityName.Text)
            Assert.Equal("", frm.cmbEntityQBFile.SelectedValue)
            Assert.Equal("Not Connected", frm.lblQBFileStatus.Text)
            ' Delete removes the selected entity from the stored settings at once, before the form
            ' closes.
            frm.btnEntityDelete.PerformClick()
            Assert.Equal({"Green Leaf Main"}, Stored(root).BlazeEntitySettings.Select(Function(be) be.EntityName))

            ' After the delete, the first list entry is the sample entity.
            frm.lbEntity.SelectedIndex = 0
            Assert.Equal(#12/1/2026#, frm.dtInvAdjustProcessed.Value)
            ' With an entity selected, the clear button reads "Reset". Clearing empties the
            ' fields, sets the date to the picker's MinDate, deselects the list and turns the
            ' update button back into "Add".
            Assert.Equal("Reset", frm.btnEntityClear.Text)
            frm.btnEntityClear.PerformClick()
            Assert.Equal("", frm.txtEntityName.Text)
            Assert.Equal(frm.dtInvAdjustProcessed.MinDate, frm.dtInvAdjustProcessed.Value)
            Assert.Equal(-1, frm.lbEntity.SelectedIndex)
            Assert.Equal("Add", frm.btnEntityAddUpdate.Text)
            Assert.Equal("Not Connected", frm.lblQBFileStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TypingANewEntityNameMeetsTheLicence()
        Dim root As String = NewSample()
        Using frm = OpenSettings("Entity")
            ' Focusing the name box first makes the move to the shop key box count as leaving it.
            ' That is when the name is checked against the licence.
            frm.txtEntityName.Focus()
            frm.txtEntityName.Text = "Green Leaf North"
            Dim said = Answering(Sub() frm.txtShopKey.Focus())
            ' The message shows the licence allows no further entity, so the typed name is cleared
            ' and Add is disabled.
            Assert.StartsWith("Add not allowed, you have reached the maximum number of Entities.", said.Single())
            Assert.Equal("", frm.txtEntityName.Text)
            Assert.False(frm.btnEntityAddUpdate.Enabled)
        End Using
        Assert.Single(Stored(root).BlazeEntitySettings)
    End Sub

    ''' <summary>Fills in a new entity without leaving the name box, so behind the licence check.</summary>
    Private Shared Sub EnterNewEntity(frm As AppSettingsTree, name As String)
        ' Setting Text without moving focus skips the check that runs on leaving the box.
        frm.txtEntityName.Text = name
        ' Reusing the sample entity's shop key raises nothing in the duplicate test below; only
        ' the name is reported there.
        frm.txtShopKey.Text = "greenleaf-main"
        ' Each value from here on fills one of the nine required selections listed in the
        ' validation test: file, sales receipt customer, subtotal, transaction fees, delivery
        ' fees, sales tax offset, A/P account, excise COGS account and bill date.
        frm.cmbEntityQBFile.SelectedValue = GreenLeafFile
        frm.cmbSalesRecCustomer.SelectedValue = "80000010-1700000000"
        frm.cmbSubtotalItem.SelectedValue = "80000060-1700000000"
        frm.cmbCardFeesItem.SelectedValue = "80000045-1700000000"
        frm.cmbDeliveryFeesItem.SelectedValue = "80000046-1700000000"
        frm.cmbTotalSalesOffsetItem.SelectedValue = "80000040-1700000000"
        frm.cmbBillAPAccount.SelectedValue = "80000006-1700000000"
        frm.cmbBillExciseCOGSAccount.SelectedValue = "8000000C-1700000000"
        frm.cmbBillDate.SelectedItem = "Create Date"
    End Sub

    <Fact>
    Public Sub AddingAnEntityBehindTheLicenceCheckSavesIt()
        Dim root As String = NewSample()
        Using frm = OpenSettings("Entity")
            EnterNewEntity(frm, "Green Leaf East")
            Assert.Equal("Add", frm.btnEntityAddUpdate.Text)
            Assert.Empty(Answering(Sub() frm.btnEntityAddUpdate.PerformClick()))
            ' The new entity joins the list beside the sample one.
            Assert.Equal(2, frm.lbEntity.Items.Count)
        End Using
        Dim east = Entity(root, "Green Leaf East")
        Assert.NotNull(east.Id)
        ' The stored file path is the relative form chosen in the combo.
        Assert.Equal(GreenLeafFile, east.QBFullFileName)
        Assert.Equal("80000045-1700000000", east.QbCardFeesItemID)
        Assert.Equal("Create Date", east.BillDate)
    End Sub

    <Fact>
    Public Sub AnEntityNeedsAUniqueNameAFileAndTheRequiredItems()
        Dim root As String = NewSample()
        Using frm = OpenSettings("Entity")
            frm.txtEntityName.Text = "Green Leaf East"
            Dim said = Answering(Sub() frm.btnEntityAddUpdate.PerformClick())
            ' Only the name is filled, so all nine required selections are reported in form order.
            ' Skip(1) drops the heading, and RemoveEmptyEntries drops the blank line after it.
            Assert.Equal({"QuickBooks File selection is required.", "QB Sales Receipt Customer selection is required.",
                          "QB Subtotal Item selection is required.", "QB Transaction Fees Item selection is required.",
                          "QB Delivery Fees Item selection is required.", "QB Sales Tax Offset Item selection is required.",
                          "QB Bill A/P Account selection is required.", "QB Bill Excise COGS Account selection is required.",
                          "Bill Date selection is required."}, said.Single().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(1))

            ' The name differs from the stored one only by case and is still reported as used, so
            ' the comparison ignores case.
            EnterNewEntity(frm, "GREEN LEAF MAIN")
            frm.cbShowReturn.Checked = True
            ' Index 0 is "<Not Selected>", so returns are shown without a chosen item.
            frm.cmbReturnItem.SelectedIndex = 0
            said = Answering(Sub() frm.btnEntityAddUpdate.PerformClick())
            Assert.Equal({"Entity Name is already used.", "QB Item selection is required to show returns."}, said.Single().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(1))
        End Using
        ' Neither refused add stored anything.
        Assert.Single(Stored(root).BlazeEntitySettings)
    End Sub

    <Fact>
    Public Sub CompareObjectsComparesEveryPropertyButTheIgnoredOnes()
        Dim first As New AppClassHelper.PaymentXref With {.BlazeValue = "Cash", .QBPaymentItemListID = "1"}
        Dim second As New AppClassHelper.PaymentXref With {.BlazeValue = "Cash", .QBPaymentItemListID = "2"}
        ' Cash with "1" against Cash with "2" differ only in QBPaymentItemListID, so the pair is
        ' unequal until that property is ignored.
        Assert.False(AppMethodHelper.CompareObjects(first, second, Nothing))
        Assert.True(AppMethodHelper.CompareObjects(first, second, New List(Of String) From {"QBPaymentItemListID"}))
        ' Two Nothing objects count as equal; Nothing against an object does not.
        Assert.True(AppMethodHelper.CompareObjects(Nothing, Nothing, Nothing))
        Assert.False(AppMethodHelper.CompareObjects(first, Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub PaymentItemsMapFindsThePaymentTypesOfTheLastThirtyDays()
        Dim root As String = NewSample()
        ShiftSalesToYesterday(root)
        ' With the map cleared, the grid holds only what the fetch adds.
        ChangeSettings(root, Sub(settings) settings.BlazeEntitySettings(0).PaymentItemXref = Nothing)
        Using frm = OpenSettings("Entity")
            frm.lbEntity.SelectedIndex = 0
            Dim said = Answering(Sub() ClickLink(frm.lnkMapPayments), onWindow:=
                Sub(window)
                    Dim map = CType(window, PaymentItemMap)
                    ' Fetching fills two payment-type rows, and the new-row line is left out of
                    ' the check. Item cells not yet chosen show "<Not Selected>".
                    map.btnGetPaymentMethods.PerformClick()
                    Dim grid = map.dgvPaymentItemMap
                    Assert.Equal({"Cash", "Credit Card"}, grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value)))
                    Assert.Equal("<Not Selected>", grid.Rows(0).Cells(1).FormattedValue)
                    For Each row As DataGridViewRow In grid.Rows
                        If row.IsNewRow Then Continue For
                        ' Columns 1 to 3 hold the payment item, the offset item and the refund
                        ' item. The first row, Cash, gets the IDs checked after the form closes.
                        row.Cells(1).Value = If(row.Index = 0, "80000050-1700000000", "80000051-1700000000")
                        row.Cells(2).Value = "8000004C-1700000000"
                        row.Cells(3).Value = If(row.Index = 0, "80000052-1700000000", "80000053-1700000000")
                    Next
                    map.btnUpdate.PerformClick()
                End Sub)
            ' Fetching is the only step that raises a message; updating and closing the map raise
            ' none.
            Assert.Equal({"Payment Options retrieved"}, said)
            ' The map's rows reach the stored entity through this entity update, which the
            ' assertions then read from disk.
            frm.btnEntityAddUpdate.PerformClick()
        End Using
        Dim cash = Entity(root, "Green Leaf Main").PaymentItemXref.Single(Function(p) p.BlazeValue = "Cash")
        Assert.Equal("80000050-1700000000", cash.QBPaymentItemListID)
        Assert.Equal("80000052-1700000000", cash.QbRefundItemListID)
    End Sub

    <Fact>
    Public Sub PaymentItemsMapRowsNeedAllThreeItemsAndAUniqueType()
        NewSample()
        Using frm = OpenSettings("Entity")
            frm.lbEntity.SelectedIndex = 0
            Dim said = Answering(Sub() ClickLink(frm.lnkMapPayments), onWindow:=
                Sub(window)
                    Dim map = CType(window, PaymentItemMap)
                    Dim grid = map.dgvPaymentItemMap
                    ' Blanking the second row's offset item makes the first update fail with the
                    ' first expected message.
                    grid.Rows(1).Cells(2).Value = ""
                    map.btnUpdate.PerformClick()
                    ' "cash " differs from the first row only by case and a trailing space, yet is
                    ' rejected as a duplicate. The message quotes it trimmed.
                    grid.Rows(1).Cells(0).Value = "cash "
                    grid.Rows(1).Cells(2).Value = "8000004C-1700000000"
                    map.btnUpdate.PerformClick()
                    ' A row typed on the new-row line starts with no items chosen.
                    grid.Rows(1).Cells(0).Value = "Credit Card"
                    ' Typing into the new-row line through the editing control and ending the edit
                    ' commits it as a real row at index 2.
                    grid.CurrentCell = grid.Rows(grid.NewRowIndex).Cells(0)
                    grid.BeginEdit(True)
                    grid.EditingControl.Text = "Check"
                    grid.NotifyCurrentCellDirty(True)
                    grid.EndEdit()
                    ' The new row gets only its payment item, so the third update fails with the
                    ' same message as the first.
                    grid.Rows(2).Cells(1).Value = "80000050-1700000000"
                    map.btnUpdate.PerformClick()
                    map.btnExit.PerformClick()
                End Sub)
            Assert.Equal({"QuickBooks Payment Item and Offset Item must be selected", "The blaze Payment 'cash' is already in the cross reference table.",
                          "QuickBooks Payment Item and Offset Item must be selected"}, said)
            ' After the three refused updates, the entity's second entry reads "Credit Card".
            Assert.Equal("Credit Card", frm.currentEntity.PaymentItemXref(1).BlazeValue)
        End Using
    End Sub

    <Fact>
    Public Sub TaxItemsMapIncludesATaxWithItsItem()
        Dim root As String = NewSample()
        Using frm = OpenSettings("Entity")
            frm.lbEntity.SelectedIndex = 0
            Answering(Sub() ClickLink(frm.lnkMapTaxes), onWindow:=
                Sub(window)
                    Dim map = CType(window, TaxItemMap)
                    ' Column 0 is the include box, column 1 the tax name and column 2 its item.
                    Dim federal = map.dgvTaxItemMap.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(1).Value) = "Federal")
                    federal.Cells(0).Value = True
                    federal.Cells(2).Value = "80000042-1700000000"
                    map.btnUpdate.PerformClick()
                End Sub)
            frm.btnEntityAddUpdate.PerformClick()
        End Using
        Dim taxes = Entity(root, "Green Leaf Main").TaxItemXref
        ' All six taxes are stored, whether included or not, and Federal is saved with its item.
        Assert.Equal(6, taxes.Count)
        Assert.True(taxes.Single(Function(t) t.BlazeValue = "Federal").Include)
        Assert.Equal("80000042-1700000000", taxes.Single(Function(t) t.BlazeValue = "Federal").QBListID)
    End Sub

    <Fact>
    Public Sub ProductsMapRefreshesTheActiveProductTypesAndMapsTheirAccounts()
        Dim root As String = NewSample()
        Using frm = OpenSettings("Entity")
            frm.lbEntity.SelectedIndex = 0
            Answering(Sub() ClickLink(frm.lnkMapProducts), onWindow:=
                Sub(window)
                    Dim map = CType(window, ProductItemMap)
                    ' Refresh lists the active product types. Column 1 holds the inventory asset
                    ' account and column 2 the cost of goods sold account.
                    map.btnRefresh.PerformClick()
                    Dim rows = map.dgvProductMap.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToList()
                    Assert.Equal({"Flower", "Edibles"}, rows.Select(Function(r) CStr(r.Cells(0).Value)))
                    rows(0).Cells(1).Value = "80000004-1700000000"
                    rows(0).Cells(2).Value = "8000000A-1700000000"
                    rows(1).Cells(1).Value = "80000005-1700000000"
                    rows(1).Cells(2).Value = "8000000B-1700000000"
                    ' A row with its accounts but no product type is kept with an empty type.
                    Dim untyped = map.dgvProductMap.Rows(map.dgvProductMap.Rows.Add())
                    untyped.Cells(1).Value = "80000004-1700000000"
                    untyped.Cells(2).Value = "8000000A-1700000000"
                    map.btnUpdate.PerformClick()
                End Sub)
            frm.btnEntityAddUpdate.PerformClick()
        End Using
        Dim products = Entity(root, "Green Leaf Main").ProductXref
        ' The stored map is sorted by product type with the empty type first. So products(2) is
        ' Flower, whose COGS account was set on the first row.
        Assert.Equal({"", "Edibles", "Flower"}, products.Select(Function(p) p.BlazeValue))
        Assert.Equal("8000000A-1700000000", products(2).QbCostOfGoodsSoldListID)
    End Sub

    <Fact>
    Public Sub MapsOfferNotSelectedWhenTheFileHasOneAssetAccountAndOneOtherCharge()
        Dim root As String = NewSample()
        Dim company = CompanyFile(root)
        ' Skip(1) keeps the first other-charge item and the first other current asset account
        ' active, and marks every later one inactive.
        For Each entry In company.Root.Elements("ItemOtherCharge").Skip(1).Concat(company.Root.Elements("Account").Where(Function(a) CStr(a.Attribute("AccountType")) = "OtherCurrentAsset").Skip(1))
            entry.SetAttributeValue("IsActive", "false")
        Next
        ' Saving over the sample's company file makes the maps read the changed lists.
        company.Save(Path.Combine(root, "qb", "GreenLeaf.qbw.xml"))
        Using frm = OpenSettings("Entity")
            frm.lbEntity.SelectedIndex = 0
            Answering(Sub() ClickLink(frm.lnkMapTaxes), onWindow:=
                Sub(window)
                    Dim federal = CType(window, TaxItemMap).dgvTaxItemMap.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(1).Value) = "Federal")
                    ' Even with a single active other-charge item, the tax row's item stays
                    ' unchosen.
                    Assert.Equal("<Not Selected>", federal.Cells(2).FormattedValue)
                    window.Close()
                End Sub)
            Dim said = Answering(Sub() ClickLink(frm.lnkMapProducts), onWindow:=
                Sub(window)
                    Dim map = CType(window, ProductItemMap)
                    map.btnRefresh.PerformClick()
                    For Each row As DataGridViewRow In map.dgvProductMap.Rows
                        ' Only the COGS column is filled, so the update is refused for the missing
                        ' inventory asset account.
                        If Not row.IsNewRow Then row.Cells(2).Value = "8000000A-1700000000"
                    Next
                    map.btnUpdate.PerformClick()
                    map.btnExit.PerformClick()
                End Sub)
            Assert.Equal({"QuickBooks Inventory Asset and Cost of Goods Sold accounts must be selected"}, said)
            ' The refused update leaves the entity's product map empty.
            Assert.Empty(frm.currentEntity.ProductXref)
        End Using
    End Sub

    <Fact>
    Public Sub TestApiAcceptsTheSampleShopAndRefusesAnUnknownOne()
        NewSample()
        Using frm = OpenSettings("Entity")
            frm.lbEntity.SelectedIndex = 0
            Dim said = Answering(Sub() frm.btnAPITest.PerformClick())
            ' The sample shop key is accepted and enables the payment map link.
            Assert.Equal({"API Connection Successful"}, said)
            Assert.True(frm.lnkMapPayments.Enabled)

            frm.txtShopKey.Text = "no-such-shop"
            said = Answering(Sub() frm.btnAPITest.PerformClick())
            ' An unknown shop key fails the test, disables the payment map link and marks the key
            ' invalid on the current entity.
            Assert.StartsWith("API Connection Failed", said.Single())
            Assert.False(frm.lnkMapPayments.Enabled)
            Assert.False(frm.currentEntity.ShopKeyValid)
        End Using
    End Sub

End Class
