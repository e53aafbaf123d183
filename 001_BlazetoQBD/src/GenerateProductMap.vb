Public Class GenerateProductMap

    ''' <summary>
    ''' Not reset in LoadSettings, so a second call keeps adding rows and height.
    ''' </summary>
    Dim parameterRows As Integer = 0

    Friend Sub LoadSettings()
        lblStatus.Text = ""
        lblQBFileStatus.Text = ""
        lblMapped.Refresh()
        lblEntity.Refresh()
        panEntity.Controls.Clear()

        Dim cbName As String
        Dim acc_path As String

        Dim bSaveSettings As Boolean = False

        ' The first pass creates a row for every unmapped entity before any connection is opened,
        ' so the whole list is visible up front.
        For Each ent In AppMethodHelper.appSettings.BlazeEntitySettings
            If ent.ProductXref Is Nothing OrElse ent.ProductXref.Count = 0 Then
                parameterRows += 1
                'Need to increase the hgt of form if more than 2 rows
                If parameterRows > 1 Then
                    ' The form grows by the same 30 pixels used for row spacing.
                    Me.Height += 30
                End If
                Dim entName = ent.EntityName
                AddNewCheckbox(entName)
                AddNewLabel(entName)
                panEntity.Refresh()
            End If
        Next

        For Each entity In AppMethodHelper.appSettings.BlazeEntitySettings
            If entity.ProductXref Is Nothing OrElse entity.ProductXref.Count = 0 Then
                lblStatus.Text = "Creating Product mapping for " & entity.EntityName
                lblStatus.Refresh()

                lblQBFileStatus.ForeColor = Color.Red
                lblQBFileStatus.Text = "Closing QuickBooks Connection"
                lblQBFileStatus.Refresh()
                ' Close any earlier connection and clear the active file before each entity, so a
                ' failed open never leaves queries running against the previous company file.
                If AppMethodHelper.qbconn IsNot Nothing Then AppMethodHelper.qbconn.Close()
                AppMethodHelper.qbComp = Nothing
                AppMethodHelper.ActiveQBFileAndPath = ""

                If Not String.IsNullOrEmpty(entity.QBFullFileName) Then

                    lblQBFileStatus.ForeColor = Color.Red
                    lblQBFileStatus.Text = "Connecting to " & IO.Path.GetFileName(entity.QBFullFileName)
                    lblQBFileStatus.Refresh()

                    AppMethodHelper.qbconn = New QBSDKHelperV2.QBSDKHelper.QBConnection()
                    AppMethodHelper.connInfo.UseCurrentOpenQBFile = AppMethodHelper.useCurrentOpenQBFile
                    AppMethodHelper.connInfo.QbFileAndPath = entity.QBFullFileName
                    AppMethodHelper.qbconn.Open(AppMethodHelper.connInfo)
                    If AppMethodHelper.qbconn.isValidQBConnection(AppMethodHelper.connInfo) = False Then
                        lblQBFileStatus.ForeColor = Color.Red
                        lblQBFileStatus.Text = "Not connected to QuickBooks"
                        lblQBFileStatus.Refresh()
                    Else
                        AppMethodHelper.ActiveQBFileAndPath = entity.QBFullFileName
                        lblQBFileStatus.ForeColor = Color.Green
                        lblQBFileStatus.Text = IO.Path.GetFileName(AppMethodHelper.ActiveQBFileAndPath)
                        lblQBFileStatus.Refresh()
                        Dim lstXref As New List(Of AppClassHelper.ProductXref)
                        Dim categories = BlazeAPIHelper.BlazeAPI.APIProductCategories.GetProductCategories("YOUR_BLAZE_AUTH_KEY", entity.ShopKey)
                        If categories IsNot Nothing AndAlso categories.values.Count > 0 Then
                            For Each category In categories.values
                                lstXref.Add(CreateProductMap(entity, category.name))
                            Next
                        Else
                            MessageBox.Show("Blaze Product Categories Not setup")
                            ' Returns without saving this entity and without closing the form; the
                            ' connection is closed. Entities handled earlier were already saved.
                            AppMethodHelper.qbconn.Close()
                            Exit Sub
                        End If

                        ' This flag is never cleared, so after the first mapped entity, every
                        ' later entity's pass saves the file again.
                        bSaveSettings = True 'need to save settings again

                        Dim accQuery As QBSDKHelperV2.QBSDKHelper.AccountQuery
                        For Each product In lstXref
                            'find the current Cash Inventory Asset account in the QB file and then find the Product being subaccounted under here 
                            'and assign the list ID
                            accQuery = New QBSDKHelperV2.QBSDKHelper.AccountQuery
                            accQuery.ListIDList.Add(entity.QBInvAdjustInvAssetAccountID)
                            Dim acc = accQuery.QuerySingle(AppMethodHelper.qbconn, AppMethodHelper.qbResponse)
                            If AppMethodHelper.qbResponse.isValidResponse AndAlso Not String.IsNullOrEmpty(acc.Name) Then
                                'if the subaccout exists we need to get the list ID and store it in the XREF node for tis product.
                                accQuery = New QBSDKHelperV2.QBSDKHelper.AccountQuery
                                ' The sub-account is found by full name, parent path joined to the
                                ' category name with ":", so it must be a direct child of the
                                ' parent account.
                                accQuery.FullNameList.Add(acc.FullName & ":" & product.BlazeValue)
                                Dim sub_acc = accQuery.QuerySingle(AppMethodHelper.qbconn, AppMethodHelper.qbResponse)
                                If AppMethodHelper.qbResponse.isValidResponse AndAlso Not String.IsNullOrEmpty(sub_acc.Name) Then
                                    ' we should remove the parent path from the subAccts
                                    acc_path = sub_acc.FullName.Substring(acc.FullName.Length + 1)
                                    ' The category is matched back by name. The ID is replaced
                                    ' only when exactly one category has that name. A missing or
                                    ' duplicate name keeps the parent account ID set in
                                    ' CreateProductMap.
                                    Dim xrefItem = lstXref.Where(Function(x) x.BlazeValue = acc_path)
                                    If xrefItem.Count = 1 Then
                                        xrefItem.Single.QbInventoryAssetListID = sub_acc.ListID
                                    End If
                                End If

                                'now do the cost of goods sold accounts
                                accQuery = New QBSDKHelperV2.QBSDKHelper.AccountQuery
                                accQuery.ListIDList.Add(entity.QBInvAdjustCOGSAccountID)
                                acc = accQuery.QuerySingle(AppMethodHelper.qbconn, AppMethodHelper.qbResponse)
                                If AppMethodHelper.qbResponse.isValidResponse AndAlso Not String.IsNullOrEmpty(acc.Name) Then
                                    'if the subaccout exists we need to get the list ID and store it in the XREF node for this product.
                                    accQuery = New QBSDKHelperV2.QBSDKHelper.AccountQuery
                                    accQuery.FullNameList.Add(acc.FullName & ":" & product.BlazeValue)
                                    sub_acc = accQuery.QuerySingle(AppMethodHelper.qbconn, AppMethodHelper.qbResponse)
                                    If AppMethodHelper.qbResponse.isValidResponse AndAlso Not String.IsNullOrEmpty(sub_acc.Name) Then
                                        ' we should remove the parent path from the subAccts
                                        acc_path = sub_acc.FullName.Substring(acc.FullName.Length + 1)
                                        Dim xrefItem = lstXref.Where(Function(x) x.BlazeValue = acc_path)
                                        If xrefItem.Count = 1 Then
                                            xrefItem.Single.QbCostOfGoodsSoldListID = sub_acc.ListID
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' Sorted by category name using a culture-sensitive comparison.
                        lstXref.Sort(Function(x, y) x.BlazeValue.CompareTo(y.BlazeValue))
                        'If there is only one node here the for each entity  transfer those nodes to the Entity setting ProductXREF
                        Dim thisEntity = AppMethodHelper.appSettings.BlazeEntitySettings.Where(Function(x) x.EntityName = entity.EntityName)
                        If thisEntity.Count = 1 Then
                            thisEntity.Single.ProductXref = lstXref
                        End If
                        ' Must build the name exactly as AddNewCheckbox does, or no checkbox is
                        ' ticked.
                        cbName = "cb" & entity.EntityName.Replace(" ", "_").Replace("'", "")
                        For Each ct As Control In panEntity.Controls
                            If ct.Name = cbName Then
                                CType(ct, CheckBox).Checked = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' If the open failed, ActiveQBFileAndPath is still "" here, so the label shows no
                ' file name.
                lblQBFileStatus.Text = "Closing Connection to " & IO.Path.GetFileName(AppMethodHelper.ActiveQBFileAndPath)
                lblQBFileStatus.Refresh()
                If AppMethodHelper.qbconn IsNot Nothing Then AppMethodHelper.qbconn.Close()

                'finished creating the product map for this ShopKey and QB file  time to save settings
                If bSaveSettings Then
                    AppMethodHelper.strXMLAppSettingsFullFileName = CommonMethod.BuildFullFilename(My.Settings.CommonDataFolder, My.Application.Info.ProductName & ".XML", "\")
                    Try
                        If IO.File.Exists(AppMethodHelper.strXMLAppSettingsFullFileName) Then
                            ' The old file is removed first so Save writes a fresh file. The
                            ' reload then re-reads it from CommonDataFolder.
                            IO.File.Delete(AppMethodHelper.strXMLAppSettingsFullFileName)
                        End If
                        AppMethodHelper.appSettings.Save(AppMethodHelper.strXMLAppSettingsFullFileName)
                        AppMethodHelper.appSettings = New AppClassHelper.AppSettings(My.Settings.CommonDataFolder)
                    Catch ex As Exception
                        MessageBox.Show("Error saving the updated Settings data", "Settings File Save Error", MessageBoxButtons.OK)
                    End Try
                End If
            End If
        Next
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both IDs start as the entity's parent accounts, so a category without a matching sub-account
    ''' still maps to the parent.
    ''' </summary>
    Private Function CreateProductMap(entity As AppClassHelper.BlazeEntity, product As String) As AppClassHelper.ProductXref
        Dim prodXref As New AppClassHelper.ProductXref
        prodXref.BlazeValue = product
        prodXref.QbInventoryAssetListID = entity.QBInvAdjustInvAssetAccountID
        prodXref.QbCostOfGoodsSoldListID = entity.QBInvAdjustCOGSAccountID

        Return prodXref
    End Function

    Public Function AddNewLabel(ByVal prompt As String) As System.Windows.Forms.Label
        'need to make sure there are no underscores in the prompt to avoid confusion with our naming standard
        Dim name As String = "lbl" & prompt.Replace(" ", "_").Replace("'", "")
        Dim newCtrl As New System.Windows.Forms.Label()
        panEntity.Controls.Add(newCtrl)
        ' parameterRows has already been incremented, so row 1 sits at 22 and row 2 at 52.
        newCtrl.Top = (parameterRows * 30) - 8
        newCtrl.Left = 50
        newCtrl.Name = name
        newCtrl.Text = prompt
        newCtrl.AutoSize = True
        newCtrl.ForeColor = Color.Black
        Return newCtrl
    End Function

    Public Function AddNewCheckbox(ByVal prompt As String) As System.Windows.Forms.CheckBox
        'need to make sure there are no underscores in the prompt to avoid confusion with our naming standard
        Dim name As String = "cb" & prompt.Replace(" ", "_").Replace("'", "")
        Dim newCtrl As New System.Windows.Forms.CheckBox()
        panEntity.Controls.Add(newCtrl)
        newCtrl.Top = (parameterRows * 30) - 8
        newCtrl.Left = 10
        newCtrl.Name = name
        newCtrl.Text = ""
        newCtrl.AutoSize = True
        newCtrl.ForeColor = Color.Black
        ' Disabled because the checkbox only marks an entity as done.
        newCtrl.Enabled = False
        Return newCtrl
    End Function

End Class
