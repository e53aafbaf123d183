' Startup half of the main form. On load it chooses between interactive and unattended mode,
' prepares folders, the log and settings, builds a product map when needed, and fills the location
' combo box with the configured entities. Interactively, picking a location shows its last receipt
' and bill dates and opens its QuickBooks file; closing the settings dialog reloads everything.
' Unattended, ProcessAllEntities checks each entity's shop key and runs ProcessReceipts only for
' those that pass. EstablishFoldersAndFiles is called before logFile or appSettings is read, both
' here and after settings change.
Imports Newtonsoft.Json
Imports APIHelper.ClassHelper.Blaze
Imports System.Data.OleDb
Imports Blaze_to_QBD.AppClassHelper
Imports BlazeAPIHelper
Imports QBSDKHelper
Imports QBSDKHelper.QBClassHelper

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets up the shared folder, the log and the settings, gives entities without a product map
    ''' one, and lists the locations. Started with /auto, the window stays hidden: every entity's
    ''' receipts are processed and the program ends.
    ''' </summary>
    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The match ignores case, so "/AUTO" also counts; any other arguments are ignored.
        hideGUI = My.Application.CommandLineArgs.Any(Function(arg) arg.Equals("/auto", StringComparison.OrdinalIgnoreCase))

        EstablishFoldersAndFiles()
        CommonMethod.LogEntry(logFile, "Started " & My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString)

        ' An entity lacks a map when ProductXref is Nothing or empty; one such entity is enough to
        ' start the generator.
        If appSettings.BlazeEntitySettings.Any(Function(be) be.ProductXref Is Nothing OrElse be.ProductXref.Count = 0) Then
            Dim productMap As New GenerateProductMap
            ' In auto mode the window is never shown, but LoadSettings still runs.
            If Not hideGUI Then productMap.Show()
            Try
                productMap.LoadSettings()
            Catch ex As Exception
                ' The failure is logged and the map window closed, and loading carries on without
                ' a map.
                CommonMethod.LogEntry(logFile, "Error creating the Product map " + ex.Message, True)
                productMap.Close()
            End Try
        End If

        SetupLocationSelection()

        If hideGUI Then
            ' Processing runs synchronously inside Load, so the form is closed only after every
            ' entity has been handled.
            ProcessAllEntities()
            Me.Close()
        End If
    End Sub

    Private Sub SetupLocationSelection()
        cmbSelectLocation.Items.Clear()
        cmbSelectLocation.DisplayMember = "EntityName"
        For Each be As BlazeEntity In appSettings.BlazeEntitySettings
            cmbSelectLocation.Items.Add(be)
        Next
        ' Clearing Text leaves no location chosen until the user picks one, and every status label
        ' starts blank.
        cmbSelectLocation.Text = ""
        lblReceiptsProcessed.Text = ""
        lblBillsProcessed.Text = ""
        lblStatus.Text = ""
        lblAllEntitiesStatus.Text = ""
        lbltrxBatch.Text = ""
        lbltrxID.Text = ""
    End Sub

    ''' <summary>The chosen location's entity name, "" when none is chosen.</summary>
    Private ReadOnly Property SelectedLocation As String
        Get
            If cmbSelectLocation.SelectedItem Is Nothing Then Return ""
            ' The cast holds because SetupLocationSelection adds only BlazeEntity items.
            Return CType(cmbSelectLocation.SelectedItem, BlazeEntity).EntityName
        End Get
    End Property

    ''' <summary>Shows the chosen location's last processed dates and opens its QuickBooks file.</summary>
    Private Sub cmbSelectLocation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSelectLocation.SelectedIndexChanged
        Dim be As BlazeEntity = TryCast(cmbSelectLocation.SelectedItem, BlazeEntity)
        If be Is Nothing Then
            lblReceiptsProcessed.Text = ""
            lblBillsProcessed.Text = ""
        Else
            ' Comparing with Nothing tests for the default date, so an entity never processed
            ' shows "Never" instead of 1/1/0001.
            lblReceiptsProcessed.Text = If(be.ReceiptLastProcessed = Nothing, "Never", be.ReceiptLastProcessed.ToShortDateString)
            lblBillsProcessed.Text = If(be.BillLastProcessed = Nothing, "Never", be.BillLastProcessed.ToShortDateString)
            ' A missing file name is passed as "", never Nothing.
            OpenQBFile(If(be.QBFullFileName, ""))
        End If
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click, menuFileExit.Click
        Me.Close()
    End Sub

    ''' <summary>After the settings window closes, the settings and the locations are read again.</summary>
    Private Sub menuFileSettingsTree_Click(sender As Object, e As EventArgs) Handles menuFileSettingsTree.Click
        Dim settingsTree As New AppSettingsTree
        settingsTree.ShowDialog()
        EstablishFoldersAndFiles()
        SetupLocationSelection()
        ' The selection was cleared, so the QuickBooks file status from the previous location is
        ' reset to black and blank.
        lblQBFileStatus.ForeColor = Color.Black
        lblQBFileStatus.Text = ""
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        MessageBox.Show(My.Application.Info.ProductName & vbLf & "Version " & My.Application.Info.Version.ToString, "About " & My.Application.Info.ProductName, MessageBoxButtons.OK)
    End Sub

    Private Sub ProcessAllEntities()
        If appSettings.BlazeEntitySettings.Count > 0 Then
            Try

                For Each be As BlazeEntity In appSettings.BlazeEntitySettings
                    CommonMethod.LogEntry(logFile, "Begin Processing Entity " + be.EntityName)
                    lblAllEntitiesStatus.Text = "Begin Processing Entity " + be.EntityName
                    ' Refresh repaints the label at once, because the loop runs on the UI thread
                    ' without yielding to the message loop.
                    lblAllEntitiesStatus.Refresh()
                    Dim validated As Boolean = False

                    Try
                        lblAllEntitiesStatus.Text = "Begin Processing Entity - Verify Shop Key and API Connection " + be.EntityName
                        lblAllEntitiesStatus.Refresh()
                        ' A failed check is only logged; validated stays False, so this entity is
                        ' skipped and the loop moves on to the next one.
                        validated = BlazeAPI.TestConnection("YOUR_BLAZE_MASTER_KEY", be.ShopKey)
                    Catch ex As Exception
                        CommonMethod.LogEntry(logFile, "Invalid Shop Key for " + be.EntityName)
                    End Try

                    ' Entities that fail the check get no "End Processing" entry, so the log shows
                    ' which ones were skipped.
                    If validated = True Then
                        ProcessReceipts(be)
                        CommonMethod.LogEntry(logFile, "End Processing Entity " + be.EntityName)
                        lblAllEntitiesStatus.Text = "End Processing Entity " + be.EntityName
                        lblAllEntitiesStatus.Refresh()
                    End If
                Next
            Catch ex As Exception
                ' This catch wraps the whole loop, so an exception from ProcessReceipts stops all
                ' remaining entities.
                CommonMethod.LogEntry(logFile, "Error Processing Entities " + ex.ToString, True)
            End Try
        Else
            ' With no entities only this line is logged; "Processing Completed" is written in both
            ' cases.
            CommonMethod.LogEntry(logFile, "No Enties setup ")

        End If
        CommonMethod.LogEntry(logFile, "Processing Completed ")
    End Sub
End Class
