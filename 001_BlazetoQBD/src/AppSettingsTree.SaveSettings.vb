' Handles the settings form's save, exit and shared-folder browsing, and checks the form's inputs
' before anything is written. Save reads the shared folder from the text box and persists it to
' My.Settings. It then reloads the settings already stored in that folder, merges them with the
' form's values and writes the result as an XML file there. Each validation helper takes the
' running error text, adds its own messages through UpdateErrorMessage and returns it, so an empty
' string means valid. The dataChanged flag decides whether exit asks for confirmation: change
' handlers set it unless initializing is true, and a successful save clears it.
Imports System.IO

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    Private Sub btnBrowseSharedFolder_Click(sender As Object, e As EventArgs) Handles btnBrowseSharedFolder.Click
        Try
            ' Cleared first so a cancelled or failed browse leaves no stale path behind; on cancel
            ' the text box is also blanked.
            defaultSharedFolderPath = ""

            Dim fb As New FolderBrowserDialog

            ' Starts browsing at the folder holding the current QuickBooks file when one is known,
            ' else at the application data folder.
            If Not String.IsNullOrEmpty(qbPathAndFileName) Then
                fb.SelectedPath = Path.GetDirectoryName(qbPathAndFileName)
            Else
                fb.SelectedPath = appFolder
            End If

            Try
                fb.ShowNewFolderButton = True

                Dim dlgresult As DialogResult = fb.ShowDialog()

                If dlgresult = Windows.Forms.DialogResult.OK Then
                    defaultSharedFolderPath = fb.SelectedPath
                Else
                    defaultSharedFolderPath = ""
                End If
                txtSharedFolder.Text = defaultSharedFolderPath
            Catch AVE As System.AccessViolationException
                ' Both handlers rethrow with the stack trace as the message, so the outer message
                ' box shows the trace rather than the original message.
                Throw New Exception(AVE.StackTrace.ToString)
            Catch ex As Exception
                Throw New Exception(ex.StackTrace.ToString)
            End Try

        Catch ex As Exception
            MessageBox.Show("Error browsing for Shared Folder:" & ControlChars.Lf & ControlChars.Lf & ex.Message, "Browse Directory Error", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        ' Only unsaved edits trigger the prompt; answering No leaves the form open.
        If dataChanged Then
            If MessageBox.Show("Do you want to exit without saving?", "Data Changed", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

    Private Sub AppSettingsTree_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        lblQBFileStatus.ForeColor = Color.Red
        lblQBFileStatus.Text = "Closing Connection to " & Path.GetFileName(ActiveQBFileAndPath)
        ' Refresh repaints the label at once, so the closing text shows while the connection close
        ' runs on the UI thread.
        lblQBFileStatus.Refresh()
        If Not qbconn Is Nothing Then
            qbconn.Close()
        End If
        ActiveQBFileAndPath = ""
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveSettings()
    End Sub

    Private Sub SaveSettings()
        ' Validation runs only in change mode; otherwise the empty string lets the save go ahead.
        ' ValidateSettings is called with no type, so only the folder and retention are checked
        ' here.
        Dim validateError As String = ""
        If changemode Then
            validateError = ValidateSettings()
        End If

        If String.IsNullOrEmpty(validateError) Then
            Dim newAppSettings As New AppClassHelper.AppSettings

            ' The folder is persisted to My.Settings before the XML write, so it stays changed
            ' even if the later save fails.
            My.Settings.CommonDataFolder = txtSharedFolder.Text.Trim
            My.Settings.Save()

            appFolder = My.Settings.CommonDataFolder
            ' Reloads whatever settings already live in the chosen folder; these supply the
            ' fallback values for anything the form doesn't hold.
            appSettings = New AppClassHelper.AppSettings(appFolder)

            'Set data from form
            If appFolder = origAppFolder Or appSettings.LogFileRetention = 0 Then
                newAppSettings.LogFileRetention = CInt(txtLogRetention.Text)
            Else
                newAppSettings.LogFileRetention = appSettings.LogFileRetention
            End If

            ' Only a checked box sets TrxLogging; otherwise it is left at the new object's initial
            ' value.
            If cbTrxLogging.Checked Then
                newAppSettings.TrxLogging = True
            Else
                cbTrxLogging.Checked = False
            End If

            ' An empty in-memory list means the form holds no files, so the folder's saved list is
            ' carried over; otherwise entries whose company name is "<None>" are dropped.
            If qbFileInfoList Is Nothing OrElse qbFileInfoList.Count = 0 Then
                newAppSettings.QBFileInfoList = appSettings.QBFileInfoList
            Else
                Dim newQBFileInfoList As New List(Of AppClassHelper.QBFileInfo)

                For Each qbFileInfo As AppClassHelper.QBFileInfo In qbFileInfoList
                    If qbFileInfo.QBCompanyname <> "<None>" Then
                        newQBFileInfoList.Add(qbFileInfo)
                    End If
                Next

                newAppSettings.QBFileInfoList = newQBFileInfoList
            End If

            ' Same fallback as the file list: an empty entity list keeps the folder's saved
            ' entities.
            If entitySettingsList Is Nothing OrElse entitySettingsList.Count = 0 Then
                newAppSettings.BlazeEntitySettings = appSettings.BlazeEntitySettings
            Else
                newAppSettings.BlazeEntitySettings = entitySettingsList
            End If

            ' The file name is the product name plus ".XML", placed in the folder typed in the
            ' text box.
            strXMLAppSettingsFullFileName = BuildFullFilename(txtSharedFolder.Text, My.Application.Info.ProductName & ".XML", "\")

            'Save entire appSetting class
            Try
                newAppSettings.Save(strXMLAppSettingsFullFileName)

                ' Reloaded from disk so appSettings matches what was written. dataChanged is
                ' cleared only when the write succeeds, so a failed save still prompts on exit.
                appSettings = New AppClassHelper.AppSettings(My.Settings.CommonDataFolder)
                dataChanged = False
            Catch ex As Exception
                MessageBox.Show("Error saving the updated Settings data", "Settings File Save Error", MessageBoxButtons.OK)
            End Try

            ' The list box and QuickBooks fields are reset whether or not the write succeeded.
            ResetQBFilesListbox()
            ClearQBInfoFields()
        Else
            MessageBox.Show("Please correct the following validation issues:" & vbLf & vbLf & validateError)
        End If
    End Sub

    Private Function ValidateSettings(Optional validationType As String = "") As String
        Dim errorMsg As String = ""

        ' "SharedFolder" and the default "" run the same two checks, and "Entity" runs only the
        ' entity checks. Any other value returns "" and passes.
        If validationType = "SharedFolder" Then
            errorMsg = ValidateSharedFolder(errorMsg)
            errorMsg = ValidateLogRetention(errorMsg)
        ElseIf validationType = "Entity" Then
            errorMsg = ValidateEntity(errorMsg)
        ElseIf validationType = "" Then
            errorMsg = ValidateSharedFolder(errorMsg)
            errorMsg = ValidateLogRetention(errorMsg)
        End If

        Return errorMsg
    End Function

    ''' <summary>
    ''' Adds a line feed only between entries: "" plus "A" gives "A", then adding "B" gives "A"
    ''' &amp; vbLf &amp; "B".
    ''' </summary>
    Private Function UpdateErrorMessage(errorMsg As String, newError As String) As String
        If Not String.IsNullOrEmpty(errorMsg) Then
            errorMsg &= vbLf
        End If

        errorMsg &= newError

        Return errorMsg
    End Function

    Private Function ValidateSharedFolder(ByVal errorMsg) As String
        ' Whitespace-only text passes the blank test but then fails Directory.Exists on the
        ' trimmed value, giving the invalid-name message.
        If String.IsNullOrEmpty(txtSharedFolder.Text) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Shared Folder cannot be blank.")
        Else
            If Directory.Exists(txtSharedFolder.Text.Trim) = False Then
                errorMsg = UpdateErrorMessage(errorMsg, "Shared Folder name is invalid.")
            End If
        End If

        Return errorMsg
    End Function

    Private Function ValidateLogRetention(ByVal errorMsg) As String
        Dim days As Integer

        ' "abc" fails parsing and gets the positive-integer message; "0" or "-5" parse but get the
        ' greater-than-zero message.
        If Integer.TryParse(txtLogRetention.Text, days) Then
            If days <= 0 Then
                errorMsg = UpdateErrorMessage(errorMsg, "Log Retention Days must be greater than zero.")
            End If
        Else
            errorMsg = UpdateErrorMessage(errorMsg, "Log Retention Days must be a positive integer.")
        End If

        Return errorMsg
    End Function

    Private Function ValidateEntity(ByVal errorMsg) As String
        If String.IsNullOrEmpty(txtEntityName.Text) Then
            errorMsg = UpdateErrorMessage(errorMsg, "Entity Name is required.")
        End If

        ' Index 0 of the QuickBooks file combo counts as no selection.
        If cmbEntityQBFile.SelectedIndex = 0 Then
            errorMsg = UpdateErrorMessage(errorMsg, "QuickBooks File selection is required.")
        End If

        ' With an entity selected, a name match is a duplicate unless it is the entity being
        ' edited, found by matching the Id shown in lblEntityID. An entity with no Id matches only
        ' when that label is blank. Names compare case-insensitively, and only the typed name is
        ' trimmed.
        If lbEntity.SelectedIndex >= 0 Then
            'Validate Entity Name in Entity List
            Dim dupName As Boolean = False
            For Each be As AppClassHelper.BlazeEntity In lbEntity.Items
                If be.EntityName.ToUpper = txtEntityName.Text.Trim.ToUpper Then
                    If be.Id Is Nothing Then
                        If Not String.IsNullOrEmpty(lblEntityID.Text) Then
                            dupName = True
                        End If
                    Else
                        If String.IsNullOrEmpty(lblEntityID.Text) Then
                            dupName = True
                        Else
                            If be.Id <> Guid.Parse(lblEntityID.Text) Then dupName = True
                        End If
                    End If
                End If
                If dupName Then
                    errorMsg = UpdateErrorMessage(errorMsg, "Entity Name is already used.")
                    Exit For
                End If
            Next
        Else
            ' With no entity selected, any case-insensitive name match in the list is a duplicate.
            For Each be As AppClassHelper.BlazeEntity In lbEntity.Items
                If be.EntityName.ToUpper = txtEntityName.Text.Trim.ToUpper Then
                    errorMsg = UpdateErrorMessage(errorMsg, "Entity Name is already used.")
                    Exit For
                End If
            Next
        End If

        ' A combo fails when nothing is selected, or when index 0 is selected and either the list
        ' has more items or that item is "<Not Selected>". So ["<Not Selected>", "Cash"] at index
        ' 0 fails, while a single real item at index 0 passes.
        If cmbSalesRecCustomer.SelectedIndex < 0 OrElse (cmbSalesRecCustomer.SelectedIndex = 0 And (cmbSalesRecCustomer.Items.Count > 1 Or cmbSalesRecCustomer.SelectedItem.Name = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Sales Receipt Customer selection is required.")
        End If

        If cmbSubtotalItem.SelectedIndex < 0 OrElse (cmbSubtotalItem.SelectedIndex = 0 And (cmbSubtotalItem.Items.Count > 1 Or cmbSubtotalItem.SelectedItem.Name = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Subtotal Item selection is required.")
        End If

        If cmbCardFeesItem.SelectedIndex < 0 OrElse (cmbCardFeesItem.SelectedIndex = 0 And (cmbCardFeesItem.Items.Count > 1 Or cmbCardFeesItem.SelectedItem.Name = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Transaction Fees Item selection is required.")
        End If

        If cmbDeliveryFeesItem.SelectedIndex < 0 OrElse (cmbDeliveryFeesItem.SelectedIndex = 0 And (cmbDeliveryFeesItem.Items.Count > 1 Or cmbDeliveryFeesItem.SelectedItem.Name = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Delivery Fees Item selection is required.")
        End If

        If cmbTotalSalesOffsetItem.SelectedIndex < 0 OrElse (cmbTotalSalesOffsetItem.SelectedIndex = 0 And (cmbTotalSalesOffsetItem.Items.Count > 1 Or cmbTotalSalesOffsetItem.SelectedItem.Name = "<Not Selected>")) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Sales Tax Offset Item selection is required.")
        End If

        ' Return and round-up items are required only when their check boxes are ticked.
        If cbShowReturn.Checked AndAlso (cmbReturnItem.SelectedIndex < 0 OrElse (cmbReturnItem.SelectedIndex = 0 AndAlso (cmbReturnItem.Items.Count > 1 OrElse cmbReturnItem.SelectedItem.Name = "<Not Selected>"))) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Item selection is required to show returns.")
        End If

        If cbRoundUp.Checked AndAlso (cmbRoundUpItem.SelectedIndex < 0 OrElse (cmbRoundUpItem.SelectedIndex = 0 AndAlso (cmbRoundUpItem.Items.Count > 1 OrElse cmbRoundUpItem.SelectedItem.Name = "<Not Selected>"))) Then
            errorMsg = UpdateErrorMessage(errorMsg, "QB Item selection is required to Round Up.")
        End If

        ' Bill accounts and the bill date are checked only while processingBills is true. The date
        ' combo holds strings, so the selected item itself is compared.
        If processingBills Then
            If cmbBillAPAccount.SelectedIndex < 0 OrElse (cmbBillAPAccount.SelectedIndex = 0 And (cmbBillAPAccount.Items.Count > 1 Or cmbBillAPAccount.SelectedItem.Name = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "QB Bill A/P Account selection is required.")
            End If

            If cmbBillExciseCOGSAccount.SelectedIndex < 0 OrElse (cmbBillExciseCOGSAccount.SelectedIndex = 0 And (cmbBillExciseCOGSAccount.Items.Count > 1 Or cmbBillExciseCOGSAccount.SelectedItem.Name = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "QB Bill Excise COGS Account selection is required.")
            End If

            If cmbBillDate.SelectedIndex < 0 OrElse (cmbBillDate.SelectedIndex = 0 And (cmbBillDate.Items.Count > 1 Or cmbBillDate.SelectedItem = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "Bill Date selection is required.")
            End If
        End If

        ' The clearing account is required only when processingCashDrop is true.
        If processingCashDrop Then
            If cmbDropClearingAccount.SelectedIndex < 0 OrElse (cmbDropClearingAccount.SelectedIndex = 0 And (cmbDropClearingAccount.Items.Count > 1 Or cmbDropClearingAccount.SelectedItem.Name = "<Not Selected>")) Then
                errorMsg = UpdateErrorMessage(errorMsg, "QB Asset Clearing Account selection is required.")
            End If

        End If

        Return errorMsg
    End Function

    Private Sub cmbARAccount_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' The initializing guard keeps the form's own loading of controls from marking the data as
        ' changed.
        If Not initializing Then dataChanged = True
    End Sub

    Private Sub txtSharedFolder_TextChanged(sender As Object, e As EventArgs) Handles txtSharedFolder.TextChanged
        If Not initializing Then dataChanged = True
    End Sub

End Class
