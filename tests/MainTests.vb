Imports System.IO
Imports Blaze_to_QBD

''' <summary>The program's start and its main window.</summary>
Public Class MainTests

    <Fact>
    Public Sub StartLoadsSettingsListsLocationsMakesLogAndProductMap()
        Dim root As String = NewSample()
        ' Opening the main window on a fresh sample must fill the location list, write today's log
        ' and save a product map into the settings.
        Using frm As Main = StartMain()
            Assert.Equal({"Green Leaf Main"}, frm.cmbSelectLocation.Items.Cast(Of AppClassHelper.BlazeEntity).Select(Function(be) be.EntityName))
            ' The log name is the product name, an underscore and today's date as yyyyMMdd, in the
            ' Logs folder under shared.
            Dim logFile As String = Path.Combine(root, "shared", "Logs", Blaze_to_QBD.My.MyProject.Application.Info.ProductName & "_" & Date.Today.ToString("yyyyMMdd") & ".log")
            Assert.Contains("Started", File.ReadAllText(logFile))

            Dim stored As New AppClassHelper.AppSettings(Path.Combine(root, "shared"))
            ' The map is read back from the saved settings and keyed by Blaze value, to check the
            ' account ListIDs filled in for each product.
            Dim map = stored.BlazeEntitySettings(0).ProductXref.ToDictionary(Function(x) x.BlazeValue)
            Assert.Equal("80000004-1700000000", map("Flower").QbInventoryAssetListID)
            Assert.Equal("8000000B-1700000000", map("Edibles").QbCostOfGoodsSoldListID)
            ' No sub-account for Tinctures: the parent accounts stand.
            Assert.Equal("80000003-1700000000", map("Tinctures").QbInventoryAssetListID)
        End Using
    End Sub

    <Fact>
    Public Sub StartRemovesLogsOlderThanTheRetentionDays()
        Dim root As String = NewSample()
        Dim logs As String = Path.Combine(root, "shared", "Logs")
        Directory.CreateDirectory(logs)
        File.WriteAllText(Path.Combine(logs, "old.log"), "")
        ' The two files sit on either side of the retention limit: the one 31 days old is removed
        ' at start and the one 29 days old is kept.
        File.SetLastWriteTime(Path.Combine(logs, "old.log"), Date.Today.AddDays(-31))
        File.WriteAllText(Path.Combine(logs, "recent.log"), "")
        File.SetLastWriteTime(Path.Combine(logs, "recent.log"), Date.Today.AddDays(-29))
        Using frm As Main = StartMain()
            Assert.False(File.Exists(Path.Combine(logs, "old.log")))
            Assert.True(File.Exists(Path.Combine(logs, "recent.log")))
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingALocationShowsItsDatesAndOpensItsCompanyFile()
        NewSample()
        Using frm As Main = StartMain()
            ' Picking the location shows its last receipt date, 12 December in the sample, and the
            ' company file name in green.
            frm.cmbSelectLocation.SelectedIndex = 0
            Assert.Equal(#12/12/2026#.ToShortDateString, frm.lblReceiptsProcessed.Text)
            Assert.Equal("GreenLeaf.qbw.xml", frm.lblQBFileStatus.Text)
            Assert.Equal(Color.Green, frm.lblQBFileStatus.ForeColor)
            ' Opening the file that is open already closes the earlier connection.
            Dim opened = AppMethodHelper.qbconn
            ' The earlier connection object is kept so that, after the reopen, its company file
            ' name can be checked as Nothing.
            frm.OpenQBFile(AppMethodHelper.ActiveQBFileAndPath)
            Assert.Null(opened.CurrentQBCompanyFileName())
            Assert.Equal("GreenLeaf.qbw.xml", frm.lblQBFileStatus.Text)

            ' A company file that is not there is not connected.
            Dim entity = CType(frm.cmbSelectLocation.Items(0), AppClassHelper.BlazeEntity)
            entity.QBFullFileName = "../qb/Missing.qbw.xml"
            ' Setting -1 first makes the move to 0 a real change of selection, so the location's
            ' file is opened again with the new, missing path.
            frm.cmbSelectLocation.SelectedIndex = -1
            frm.cmbSelectLocation.SelectedIndex = 0
            Assert.Equal("Not connected to QuickBooks", frm.lblQBFileStatus.Text)
            Assert.Equal(Color.Red, frm.lblQBFileStatus.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub HelpAboutViewLogFilesAndExit()
        NewSample()
        Dim info = Blaze_to_QBD.My.MyProject.Application.Info
        Using frm As Main = StartMain()
            ' About shows a single message: the product name, a line feed and the version.
            Assert.Equal({info.ProductName & vbLf & "Version " & info.Version.ToString}, Answering(Sub() frm.AboutToolStripMenuItem.PerformClick()))
            Dim fileDialog As Form = Nothing
            ' View Log Files opens a window; the callback keeps it and closes it so that the click
            ' returns.
            Answering(Sub() frm.ViewLogFilesToolStripMenuItem.PerformClick(), onWindow:=Sub(window)
                                                                                        fileDialog = window
                                                                                        window.Close()
                                                                                    End Sub)
            Assert.NotNull(fileDialog)
            frm.btnExit.PerformClick()
            Assert.False(frm.Visible)
        End Using
        ' A second window is started because the first one was exited, and the File menu's Exit
        ' must hide it just as the button did.
        Using frm As Main = StartMain()
            frm.menuFileExit.PerformClick()
            Assert.False(frm.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsXmlRoundTripKeepsEveryValue()
        Dim root As String = NewSample()
        Dim loaded As New AppClassHelper.AppSettings(Path.Combine(root, "shared"))
        Directory.CreateDirectory(Path.Combine(root, "copy"))
        ' The loaded settings are saved to a new folder and read back from there, so any value
        ' lost in writing or reading the XML shows up as a difference.
        loaded.Save(Path.Combine(root, "copy", SettingsFileName))
        Dim again As New AppClassHelper.AppSettings(Path.Combine(root, "copy"))

        ' These list members are passed to CompareObjects. Two of their fields, the refund item
        ' ListIDs and the tax Include flags, are compared directly below.
        Dim lists As New List(Of String) From {"PaymentItemXref", "TaxItemXref", "ProductXref", "CashDropXref", "InvAdjustXref"}
        Assert.True(AppMethodHelper.CompareObjects(loaded.BlazeEntitySettings(0), again.BlazeEntitySettings(0), lists))
        Assert.True(AppMethodHelper.CompareObjects(loaded.QBFileInfoList(0), again.QBFileInfoList(0), Nothing))
        Assert.Equal(loaded.BlazeEntitySettings(0).PaymentItemXref.Select(Function(x) x.QbRefundItemListID), again.BlazeEntitySettings(0).PaymentItemXref.Select(Function(x) x.QbRefundItemListID))
        Assert.Equal(loaded.BlazeEntitySettings(0).TaxItemXref.Select(Function(x) x.Include), again.BlazeEntitySettings(0).TaxItemXref.Select(Function(x) x.Include))
        ' The date and the logging flag are checked as read from the copy.
        Assert.Equal(#12/12/2026#, again.BlazeEntitySettings(0).ReceiptLastProcessed)
        Assert.True(again.TrxLogging)
    End Sub

End Class
