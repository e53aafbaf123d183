' Helper routines and event handlers for the main Windows form. They fetch a product from the
' Blaze API, shorten vendor names, and switch between the single-date and cutoff-date controls,
' which exclude each other. Other routines open log files, run the delete-transactions dialog,
' draw progress text onto progress bars, and switch the QuickBooks connection. OpenQBFile keeps
' qbconn, qbComp and ActiveQBFileAndPath in step, and the form's other code reads that shared
' state. The designer code builds the controls these handlers change.
Imports System
Imports BlazeAPIHelper
Imports BlazeAPIHelper.BlazeAPI
Imports BlazeAPIHelper.BlazeAPI.APIProduct
Imports BlazeAPIHelper.BlazeAPI.APIProductCategory
Imports BlazeAPIHelper.BlazeAPI.APISale
Imports BlazeAPIHelper.BlazeAPI.APIMember
Imports BlazeAPIHelper.BlazeAPI.CommonObjects
Imports BlazeAPIHelper.BlazeAPI.APIVendor
Imports BlazeAPIHelper.BlazeAPI.APIPayment
Imports System.Runtime.CompilerServices
Imports QBSDKHelperV2.QBSDKHelper
Imports System.Text.RegularExpressions


Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Private Methods"

    ''' <summary>
    ''' Any exception from the API call is caught here, and the method returns Nothing instead.
    ''' Callers must test for Nothing rather than catch errors.
    ''' </summary>
    Private Function GetProduct(ProductID As String, ShopKey As String)

        Dim currProduct As Product
        Try
            currProduct = BlazeAPI.APIProduct.GetProduct("YOUR_API_KEY", ShopKey, ProductID)

        Catch ex As Exception
            currProduct = Nothing
        End Try

        Return currProduct

    End Function

    ''' <summary>
    ''' Keeps at most the first 41 characters, then cuts at the first colon. For example, "Acme
    ''' Supply: East" becomes "Acme Supply", and a name starting with ":" becomes "". A colon after
    ''' character 41 has already been removed by the truncation, so it never cuts the name. fullName
    ''' must not be Nothing, because Length is read first.
    ''' </summary>
    Private Function AdjustVendorName(fullName As String) As String

        Dim result As String = ""
        If fullName.Length <= 41 Then
            result = fullName
        Else
            result = fullName.Substring(0, 41)        ' count from 0
        End If

        Dim colonPosition As Integer = result.IndexOf(":")
        ' IndexOf returns -1 when there is no colon, so the truncated text is kept unchanged.
        If colonPosition > 0 Then
            result = result.Substring(0, colonPosition)
        ElseIf colonPosition = 0 Then
            result = ""
        End If

        Return result

    End Function


    ''' <summary>
    ''' Checking this box unchecks the cutoff box, and that raises its handler, which hides the
    ''' cutoff controls. Setting Checked to the value it already has raises no event, so the two
    ''' handlers cannot loop.
    ''' </summary>
    Private Sub cbSingleDate_CheckedChanged(sender As Object, e As EventArgs) Handles cbSingleDate.CheckedChanged
        If cbSingleDate.Checked = True Then

            ' Display the single date group
            Label2.Visible = True
            dtReceipts.Visible = True
            dtReceipts.Checked = True
            dtBills.Visible = True
            dtBills.Checked = True

            ' and make sure the cutoff date is unchecked and hidden
            cbCutoffDate.Checked = False
            lblCutoffDate.Visible = False
            dtpCutoffDate.Visible = False
        Else
            ' hide the single date group
            Label2.Visible = False
            dtReceipts.Visible = False
            dtReceipts.Checked = False
            dtBills.Visible = False
            dtBills.Checked = False
        End If

        ' No matter what set the dates to yesterday
        Dim yesterday As Date = DateTime.Today.Subtract(New TimeSpan(1))
        dtReceipts.Value = yesterday.Date
        dtBills.Value = yesterday.Date

        dtReceipts.Refresh()
        dtBills.Refresh()

    End Sub

    ''' <summary>
    ''' Checking this box unchecks cbSingleDate. That handler's Else branch then hides and unchecks
    ''' the single-date pickers and resets them to yesterday. Unchecking this box only hides the
    ''' cutoff controls and leaves the single-date group hidden.
    ''' </summary>
    Private Sub cbCutoffDate_CheckedChanged(sender As Object, e As EventArgs) Handles cbCutoffDate.CheckedChanged
        If cbCutoffDate.Checked = True Then
            ' Make the cutoff date visible
            lblCutoffDate.Visible = True
            dtpCutoffDate.Visible = True
            cbSingleDate.Checked = False
            Label2.Visible = False
            dtReceipts.Visible = False
            dtBills.Visible = False
        Else
            ' make the cutoff date invisible
            lblCutoffDate.Visible = False
            dtpCutoffDate.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' The chosen .log or .xlsx file is opened by the shell with its default application through
    ''' Process.Start. Any failure, including a failure to start the process, is shown in a message
    ''' box.
    ''' </summary>
    Private Sub ViewLogFilesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ViewLogFilesToolStripMenuItem.Click

        Dim fileDialog As New OpenFileDialog()

        Try
            fileDialog.AddExtension = True
            fileDialog.InitialDirectory = logFolder
            fileDialog.Filter = "Logs and Summaries|*.log; *.xlsx"
            Dim results As DialogResult = fileDialog.ShowDialog()

            If results = Windows.Forms.DialogResult.OK Then
                If fileDialog.CheckFileExists And fileDialog.CheckPathExists Then
                    Process.Start(fileDialog.FileName)
                End If
            End If

        Catch ex As Exception

            MessageBox.Show("Exception when attempting to access the Log files" & vbLf & vbLf & "Message: " & ex.Message & vbLf & vbLf & "Stack Trace: " & ex.StackTrace.ToString(), "Log FIles Error", MessageBoxButtons.OK)

        End Try

    End Sub

    Private Sub btnProcessSelected_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub DeleteTransactionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteTransactionsToolStripMenuItem.Click
        CallDeleteTransactionsForm(SelectedLocation)
    End Sub

    ''' <summary>
    ''' The sequence is: load the settings, clear the status line, show the dialog modally, dispose
    ''' it, then restore the main form with ResetForm.
    ''' </summary>
    Private Sub CallDeleteTransactionsForm(compName As String)

        Dim frmDeleteTrx As New DeleteTransactions

        ' Settings are loaded before the dialog is shown. An exception from the dialog is shown,
        ' and ResetForm below always runs.
        frmDeleteTrx.LoadSettings()

        lblStatus.Text = ""
        lblStatus.Refresh()

        Try
            frmDeleteTrx.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Error deleting transactions:" & vbLf & vbLf & ex.Message, "Delete Transactions", MessageBoxButtons.OK)
        End Try
        frmDeleteTrx.Dispose()

        ResetForm()

    End Sub

    ''' <summary>
    ''' Minimum is set before Maximum, and Maximum is raised to Minimum if it is smaller. For
    ''' example, min 0 and max -1 give a 0..0 bar, so later percent calculations take the zero-range
    ''' branch.
    ''' </summary>
    Private Sub SetupProgressBar(progressBar As ProgressBar, minValue As Integer, maxValue As Integer)

        progressBar.Minimum = minValue
        ' initialize the max value to be at least the minimum
        If maxValue < minValue Then maxValue = minValue
        progressBar.Maximum = maxValue    ' set that value
        progressBar.Value = minValue      ' set the bar value to be the minimum
        progressBar.Visible = True

    End Sub

    ''' <summary>
    ''' Increment stops at Maximum, so calls past the end leave the value unchanged. For example,
    ''' with a 0..8 bar, the third call gives 3/8 = 37.5, which CInt rounds to 38, and the text "3
    ''' of 8 (38%)" is drawn centred. The text is painted straight onto the control's surface on
    ''' each call, so it is not part of the bar's own repaint.
    ''' </summary>
    Private Sub IncrementProgressBar(progressBar As ProgressBar)

        ' increment the progress bar to the next value
        progressBar.Increment(1)

        ' since the progress bar does not update its own text value with a percent of completion after each increment, set it here
        Dim percentValue As Integer
        If (progressBar.Maximum - progressBar.Minimum) > 0 Then
            percentValue = CInt((CDbl(progressBar.Value - progressBar.Minimum) / CDbl(progressBar.Maximum - progressBar.Minimum)) * 100)
        Else
            percentValue = 100
        End If

        Dim displayText As String = ""

        displayText = progressBar.Value.ToString() & " of " & progressBar.Maximum.ToString() & " (" & percentValue.ToString() & "%)"

        Using g As Graphics = progressBar.CreateGraphics()

            g.DrawString(displayText, SystemFonts.DefaultFont, Brushes.Black, New PointF(CSng(progressBar.Width / 2 - g.MeasureString(displayText, SystemFonts.DefaultFont).Width / 2), CSng(progressBar.Height / 2 - g.MeasureString(displayText, SystemFonts.DefaultFont).Height / 2)))
        End Using

    End Sub

    ''' <summary>
    ''' Connect to the given QuickBooks file, closing any other file that is currently open.
    ''' </summary>
    Friend Sub OpenQBFile(qbFullFileName As String)

        ' if a QB file is currently open, but it is not the same one we are about to process data into  (ie, this should never happen)
        If Not qbFullFileName.Equals(ActiveQBFileAndPath) Then
            ' then disconnect from that file

            lblQBFileStatus.ForeColor = Color.Red
            ' Runs whenever the requested path differs from the active one, including an empty
            ' request. An empty request therefore just disconnects. qbFullFileName must not be
            ' Nothing, because Equals is called on it.
            lblQBFileStatus.Text = "Closing Connection to " & System.IO.Path.GetFileName(ActiveQBFileAndPath)
            lblQBFileStatus.Refresh()

            If qbconn IsNot Nothing Then qbconn.Close()
            qbComp = Nothing
            ActiveQBFileAndPath = ""
        End If

        ' now, if there is a file to open, do so
        If Not String.IsNullOrEmpty(qbFullFileName) Then

            lblQBFileStatus.ForeColor = Color.Red
            lblQBFileStatus.Text = "Connecting to " & System.IO.Path.GetFileName(qbFullFileName)
            lblQBFileStatus.Refresh()

            ' This block also runs when the path equals the active file. In that case the existing
            ' connection is closed and a new one is opened with the current useCurrentOpenQBFile
            ' setting.
            If qbconn IsNot Nothing Then qbconn.Close()
            qbconn = New QBSDKHelperV2.QBSDKHelper.QBConnection()
            connInfo.UseCurrentOpenQBFile = useCurrentOpenQBFile
            connInfo.QbFileAndPath = qbFullFileName
            qbconn.Open(connInfo)

            ' ActiveQBFileAndPath is assigned only when the connection is valid, and the label
            ' turns green only in that case.
            If Not qbconn.isValidQBConnection(connInfo) Then
                ' if the connection didn't work, show the message and stop.
                lblQBFileStatus.ForeColor = Color.Red
                lblQBFileStatus.Text = "Not connected to QuickBooks"
                lblQBFileStatus.Refresh()
            Else
                ActiveQBFileAndPath = qbFullFileName        ' if the qb is open now, set to this one
                lblQBFileStatus.ForeColor = Color.Green
                lblQBFileStatus.Text = System.IO.Path.GetFileName(ActiveQBFileAndPath)
                lblQBFileStatus.Refresh()
            End If
        End If

    End Sub

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Designer components are released only on an explicit dispose. The base Dispose runs
            ' in Finally, so it runs even if that step throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.AppMenuStrip = New System.Windows.Forms.MenuStrip()
        Me.menuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileSettingsTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileTestQuickBooksConnection = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileTestBlazeConnection = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteTransactionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewLogFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.panSelection = New System.Windows.Forms.Panel()
        Me.pbTrxID = New System.Windows.Forms.ProgressBar()
        Me.pbTrxBatch = New System.Windows.Forms.ProgressBar()
        Me.cbCutoffDate = New System.Windows.Forms.CheckBox()
        Me.lblCutoffDate = New System.Windows.Forms.Label()
        Me.dtpCutoffDate = New System.Windows.Forms.DateTimePicker()
        Me.cbSingleDate = New System.Windows.Forms.CheckBox()
        Me.lblTransID = New System.Windows.Forms.Label()
        Me.lblTransBatch = New System.Windows.Forms.Label()
        Me.lbltrxID = New System.Windows.Forms.Label()
        Me.lbltrxBatch = New System.Windows.Forms.Label()
        Me.dtBills = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtReceipts = New System.Windows.Forms.DateTimePicker()
        Me.cbProcessBills = New System.Windows.Forms.CheckBox()
        Me.cbProcessReceipts = New System.Windows.Forms.CheckBox()
        Me.lblBillsProcessed = New System.Windows.Forms.Label()
        Me.lblReceiptsProcessed = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnProcessBills = New System.Windows.Forms.Button()
        Me.lblQBFileStatus = New System.Windows.Forms.Label()
        Me.btnProcessReceipts = New System.Windows.Forms.Button()
        Me.cmbSelectLocation = New System.Windows.Forms.ComboBox()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblAllEntitiesStatus = New System.Windows.Forms.Label()
        Me.AppMenuStrip.SuspendLayout()
        Me.panSelection.SuspendLayout()
        Me.SuspendLayout()
        '
        'AppMenuStrip
        '
        Me.AppMenuStrip.BackColor = System.Drawing.SystemColors.Window
        Me.AppMenuStrip.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AppMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFile, Me.HelpToolStripMenuItem})
        Me.AppMenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.AppMenuStrip.Name = "AppMenuStrip"
        Me.AppMenuStrip.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
        Me.AppMenuStrip.Size = New System.Drawing.Size(597, 24)
        Me.AppMenuStrip.TabIndex = 86
        Me.AppMenuStrip.Text = "MenuStrip1"
        '
        'menuFile
        '
        Me.menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFileSettingsTree, Me.menuFileTestQuickBooksConnection, Me.menuFileTestBlazeConnection, Me.DeleteTransactionsToolStripMenuItem, Me.menuFileExit})
        Me.menuFile.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.menuFile.Name = "menuFile"
        Me.menuFile.Size = New System.Drawing.Size(37, 20)
        Me.menuFile.Text = "&File"
        '
        'menuFileSettingsTree
        '
        Me.menuFileSettingsTree.Name = "menuFileSettingsTree"
        Me.menuFileSettingsTree.Size = New System.Drawing.Size(279, 22)
        Me.menuFileSettingsTree.Text = "&Settings"
        '
        'menuFileTestQuickBooksConnection
        '
        Me.menuFileTestQuickBooksConnection.Name = "menuFileTestQuickBooksConnection"
        Me.menuFileTestQuickBooksConnection.Size = New System.Drawing.Size(279, 22)
        Me.menuFileTestQuickBooksConnection.Text = "Test Open &QuickBooks File Connection"
        Me.menuFileTestQuickBooksConnection.Visible = False
        '
        'menuFileTestBlazeConnection
        '
        Me.menuFileTestBlazeConnection.Name = "menuFileTestBlazeConnection"
        Me.menuFileTestBlazeConnection.Size = New System.Drawing.Size(279, 22)
        Me.menuFileTestBlazeConnection.Text = "Test T&reez Database Connection"
        Me.menuFileTestBlazeConnection.Visible = False
        '
        'DeleteTransactionsToolStripMenuItem
        '
        Me.DeleteTransactionsToolStripMenuItem.Name = "DeleteTransactionsToolStripMenuItem"
        Me.DeleteTransactionsToolStripMenuItem.Size = New System.Drawing.Size(279, 22)
        Me.DeleteTransactionsToolStripMenuItem.Text = "Delete Transactions"
        '
        'menuFileExit
        '
        Me.menuFileExit.Name = "menuFileExit"
        Me.menuFileExit.Size = New System.Drawing.Size(279, 22)
        Me.menuFileExit.Text = "E&xit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStripSeparator5, Me.ViewLogFilesToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(145, 6)
        '
        'ViewLogFilesToolStripMenuItem
        '
        Me.ViewLogFilesToolStripMenuItem.Name = "ViewLogFilesToolStripMenuItem"
        Me.ViewLogFilesToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.ViewLogFilesToolStripMenuItem.Text = "View Log Files"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'panSelection
        '
        Me.panSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.panSelection.Controls.Add(Me.pbTrxID)
        Me.panSelection.Controls.Add(Me.pbTrxBatch)
        Me.panSelection.Controls.Add(Me.cbCutoffDate)
        Me.panSelection.Controls.Add(Me.lblCutoffDate)
        Me.panSelection.Controls.Add(Me.dtpCutoffDate)
        Me.panSelection.Controls.Add(Me.cbSingleDate)
        Me.panSelection.Controls.Add(Me.lblTransID)
        Me.panSelection.Controls.Add(Me.lblTransBatch)
        Me.panSelection.Controls.Add(Me.lbltrxID)
        Me.panSelection.Controls.Add(Me.lbltrxBatch)
        Me.panSelection.Controls.Add(Me.lblAllEntitiesStatus)
        Me.panSelection.Controls.Add(Me.dtBills)
        Me.panSelection.Controls.Add(Me.Label2)
        Me.panSelection.Controls.Add(Me.dtReceipts)
        Me.panSelection.Controls.Add(Me.cbProcessBills)
        Me.panSelection.Controls.Add(Me.cbProcessReceipts)
        Me.panSelection.Controls.Add(Me.lblBillsProcessed)
        Me.panSelection.Controls.Add(Me.lblReceiptsProcessed)
        Me.panSelection.Controls.Add(Me.Label5)
        Me.panSelection.Controls.Add(Me.btnProcessBills)
        Me.panSelection.Controls.Add(Me.lblQBFileStatus)
        Me.panSelection.Controls.Add(Me.btnProcessReceipts)
        Me.panSelection.Controls.Add(Me.cmbSelectLocation)
        Me.panSelection.Controls.Add(Me.btnExit)
        Me.panSelection.Controls.Add(Me.lblStatus)
        Me.panSelection.Location = New System.Drawing.Point(4, 28)
        Me.panSelection.Name = "panSelection"
        Me.panSelection.Size = New System.Drawing.Size(581, 418)
        Me.panSelection.TabIndex = 1025
        '
        'pbTrxID
        '
        Me.pbTrxID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pbTrxID.Location = New System.Drawing.Point(44, 378)
        Me.pbTrxID.Name = "pbTrxID"
        Me.pbTrxID.Size = New System.Drawing.Size(429, 23)
        Me.pbTrxID.TabIndex = 1050
        Me.pbTrxID.Visible = False
        '
        'pbTrxBatch
        '
        Me.pbTrxBatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pbTrxBatch.Location = New System.Drawing.Point(44, 329)
        Me.pbTrxBatch.Name = "pbTrxBatch"
        Me.pbTrxBatch.Size = New System.Drawing.Size(429, 23)
        Me.pbTrxBatch.TabIndex = 1049
        Me.pbTrxBatch.Visible = False
        '
        'cbCutoffDate
        '
        Me.cbCutoffDate.AutoSize = True
        Me.cbCutoffDate.Location = New System.Drawing.Point(44, 153)
        Me.cbCutoffDate.Name = "cbCutoffDate"
        Me.cbCutoffDate.Size = New System.Drawing.Size(102, 17)
        Me.cbCutoffDate.TabIndex = 1024
        Me.cbCutoffDate.Text = "Use Cutoff Date"
        Me.cbCutoffDate.UseVisualStyleBackColor = True
        '
        'lblCutoffDate
        '
        Me.lblCutoffDate.AutoSize = True
        Me.lblCutoffDate.Location = New System.Drawing.Point(241, 155)
        Me.lblCutoffDate.Name = "lblCutoffDate"
        Me.lblCutoffDate.Size = New System.Drawing.Size(61, 13)
        Me.lblCutoffDate.TabIndex = 1023
        Me.lblCutoffDate.Text = "Cutoff Date"
        Me.lblCutoffDate.Visible = False
        '
        'dtpCutoffDate
        '
        Me.dtpCutoffDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpCutoffDate.Location = New System.Drawing.Point(355, 151)
        Me.dtpCutoffDate.Name = "dtpCutoffDate"
        Me.dtpCutoffDate.Size = New System.Drawing.Size(118, 20)
        Me.dtpCutoffDate.TabIndex = 1022
        Me.dtpCutoffDate.Visible = False
        '
        'cbSingleDate
        '
        Me.cbSingleDate.AutoSize = True
        Me.cbSingleDate.Location = New System.Drawing.Point(355, 6)
        Me.cbSingleDate.Name = "cbSingleDate"
        Me.cbSingleDate.Size = New System.Drawing.Size(128, 17)
        Me.cbSingleDate.TabIndex = 1021
        Me.cbSingleDate.Text = "Process Single Date?"
        Me.cbSingleDate.UseVisualStyleBackColor = True
        '
        'lblTransID
        '
        Me.lblTransID.AutoSize = True
        Me.lblTransID.Location = New System.Drawing.Point(41, 362)
        Me.lblTransID.Name = "lblTransID"
        Me.lblTransID.Size = New System.Drawing.Size(83, 13)
        Me.lblTransID.TabIndex = 1020
        Me.lblTransID.Text = "Transaction No:"
        '
        'lblTransBatch
        '
        Me.lblTransBatch.AutoSize = True
        Me.lblTransBatch.Location = New System.Drawing.Point(41, 313)
        Me.lblTransBatch.Name = "lblTransBatch"
        Me.lblTransBatch.Size = New System.Drawing.Size(100, 13)
        Me.lblTransBatch.TabIndex = 1019
        Me.lblTransBatch.Text = "Transaction Batch: "
        '
        'lbltrxID
        '
        Me.lbltrxID.AutoSize = True
        Me.lbltrxID.Location = New System.Drawing.Point(147, 362)
        Me.lbltrxID.Name = "lbltrxID"
        Me.lbltrxID.Size = New System.Drawing.Size(50, 13)
        Me.lbltrxID.TabIndex = 1018
        Me.lbltrxID.Text = "ProdTest"
        '
        'lbltrxBatch
        '
        Me.lbltrxBatch.AutoSize = True
        Me.lbltrxBatch.Location = New System.Drawing.Point(147, 313)
        Me.lbltrxBatch.Name = "lbltrxBatch"
        Me.lbltrxBatch.Size = New System.Drawing.Size(43, 13)
        Me.lbltrxBatch.TabIndex = 1017
        Me.lbltrxBatch.Text = "TrxTest"
        '
        'dtBills
        '
        Me.dtBills.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtBills.Location = New System.Drawing.Point(355, 103)
        Me.dtBills.Name = "dtBills"
        Me.dtBills.ShowCheckBox = True
        Me.dtBills.Size = New System.Drawing.Size(118, 20)
        Me.dtBills.TabIndex = 1009
        Me.dtBills.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(376, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 13)
        Me.Label2.TabIndex = 1008
        Me.Label2.Text = "Single Date"
        Me.Label2.Visible = False
        '
        'dtReceipts
        '
        Me.dtReceipts.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtReceipts.Location = New System.Drawing.Point(355, 53)
        Me.dtReceipts.Name = "dtReceipts"
        Me.dtReceipts.ShowCheckBox = True
        Me.dtReceipts.Size = New System.Drawing.Size(118, 20)
        Me.dtReceipts.TabIndex = 1007
        Me.dtReceipts.Visible = False
        '
        'cbProcessBills
        '
        Me.cbProcessBills.AutoSize = True
        Me.cbProcessBills.Location = New System.Drawing.Point(12, 110)
        Me.cbProcessBills.Name = "cbProcessBills"
        Me.cbProcessBills.Size = New System.Drawing.Size(15, 14)
        Me.cbProcessBills.TabIndex = 1001
        Me.cbProcessBills.UseVisualStyleBackColor = True
        Me.cbProcessBills.Visible = False
        '
        'cbProcessReceipts
        '
        Me.cbProcessReceipts.AutoSize = True
        Me.cbProcessReceipts.Location = New System.Drawing.Point(12, 60)
        Me.cbProcessReceipts.Name = "cbProcessReceipts"
        Me.cbProcessReceipts.Size = New System.Drawing.Size(15, 14)
        Me.cbProcessReceipts.TabIndex = 1000
        Me.cbProcessReceipts.UseVisualStyleBackColor = True
        Me.cbProcessReceipts.Visible = False
        '
        'lblBillsProcessed
        '
        Me.lblBillsProcessed.AutoSize = True
        Me.lblBillsProcessed.Location = New System.Drawing.Point(241, 109)
        Me.lblBillsProcessed.Name = "lblBillsProcessed"
        Me.lblBillsProcessed.Size = New System.Drawing.Size(80, 13)
        Me.lblBillsProcessed.TabIndex = 110
        Me.lblBillsProcessed.Text = "Last Processed"
        '
        'lblReceiptsProcessed
        '
        Me.lblReceiptsProcessed.AutoSize = True
        Me.lblReceiptsProcessed.Location = New System.Drawing.Point(241, 59)
        Me.lblReceiptsProcessed.Name = "lblReceiptsProcessed"
        Me.lblReceiptsProcessed.Size = New System.Drawing.Size(80, 13)
        Me.lblReceiptsProcessed.TabIndex = 109
        Me.lblReceiptsProcessed.Text = "Last Processed"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(241, 32)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 13)
        Me.Label5.TabIndex = 108
        Me.Label5.Text = "Last Processed"
        '
        'btnProcessBills
        '
        Me.btnProcessBills.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProcessBills.Location = New System.Drawing.Point(44, 103)
        Me.btnProcessBills.Name = "btnProcessBills"
        Me.btnProcessBills.Size = New System.Drawing.Size(166, 27)
        Me.btnProcessBills.TabIndex = 30
        Me.btnProcessBills.Text = "Bills"
        Me.btnProcessBills.UseVisualStyleBackColor = True
        '
        'lblQBFileStatus
        '
        Me.lblQBFileStatus.AutoSize = True
        Me.lblQBFileStatus.Location = New System.Drawing.Point(41, 240)
        Me.lblQBFileStatus.Name = "lblQBFileStatus"
        Me.lblQBFileStatus.Size = New System.Drawing.Size(79, 13)
        Me.lblQBFileStatus.TabIndex = 105
        Me.lblQBFileStatus.Text = "Not Connected"
        '
        'btnProcessReceipts
        '
        Me.btnProcessReceipts.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProcessReceipts.Location = New System.Drawing.Point(44, 53)
        Me.btnProcessReceipts.Name = "btnProcessReceipts"
        Me.btnProcessReceipts.Size = New System.Drawing.Size(166, 27)
        Me.btnProcessReceipts.TabIndex = 20
        Me.btnProcessReceipts.Text = "Receipts"
        Me.btnProcessReceipts.UseVisualStyleBackColor = True
        '
        'cmbSelectLocation
        '
        Me.cmbSelectLocation.FormattingEnabled = True
        Me.cmbSelectLocation.Location = New System.Drawing.Point(44, 3)
        Me.cmbSelectLocation.Name = "cmbSelectLocation"
        Me.cmbSelectLocation.Size = New System.Drawing.Size(166, 21)
        Me.cmbSelectLocation.TabIndex = 10
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(44, 258)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(166, 27)
        Me.btnExit.TabIndex = 999
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(41, 293)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(57, 13)
        Me.lblStatus.TabIndex = 96
        Me.lblStatus.Text = "Status text"
        '
        'lblAllEntitiesStatus
        '
        Me.lblAllEntitiesStatus.AutoSize = True
        Me.lblAllEntitiesStatus.Location = New System.Drawing.Point(41, 215)
        Me.lblAllEntitiesStatus.Name = "lblAllEntitiesStatus"
        Me.lblAllEntitiesStatus.Size = New System.Drawing.Size(79, 13)
        Me.lblAllEntitiesStatus.TabIndex = 1013
        Me.lblAllEntitiesStatus.Text = "Not Connected"
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(597, 458)
        Me.Controls.Add(Me.AppMenuStrip)
        Me.Controls.Add(Me.panSelection)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Main"
        Me.Text = "Blaze to QuickBooks Integrator"
        Me.AppMenuStrip.ResumeLayout(False)
        Me.AppMenuStrip.PerformLayout()
        Me.panSelection.ResumeLayout(False)
        Me.panSelection.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clauses in this class attach to these controls' events.
    ''' </summary>
    Friend WithEvents AppMenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents menuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFileSettingsTree As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFileTestQuickBooksConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFileTestBlazeConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator

End Class
