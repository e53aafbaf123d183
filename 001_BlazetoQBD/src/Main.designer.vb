<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Main
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents panSelection As Panel
    Friend WithEvents dtBills As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents dtReceipts As DateTimePicker
    Friend WithEvents cbProcessBills As CheckBox
    Friend WithEvents cbProcessReceipts As CheckBox
    Friend WithEvents lblBillsProcessed As Label
    Friend WithEvents lblReceiptsProcessed As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents btnProcessBills As Button
    Friend WithEvents lblQBFileStatus As Label
    Friend WithEvents btnProcessReceipts As Button
    Friend WithEvents cmbSelectLocation As ComboBox
    Friend WithEvents btnExit As Button
    Friend WithEvents lblStatus As Label
    Friend WithEvents lbltrxID As Label
    Friend WithEvents lbltrxBatch As Label
    Friend WithEvents lblTransID As Label
    Friend WithEvents lblTransBatch As Label
    Friend WithEvents cbSingleDate As CheckBox
    Friend WithEvents lblCutoffDate As Label
    Friend WithEvents dtpCutoffDate As DateTimePicker
    Friend WithEvents cbCutoffDate As CheckBox
    Friend WithEvents ViewLogFilesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteTransactionsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents pbTrxID As ProgressBar
    Friend WithEvents pbTrxBatch As ProgressBar
    Friend WithEvents lblAllEntitiesStatus As Label
End Class
