' Wires the bill and receipt buttons of the main form: each passes the selected location to its
' processing routine, shows a completion box only when the GUI is not hidden and no database error
' text is held, then resets the controls.
Option Strict On

Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A non-empty value suppresses the completion message in both button handlers.
    ''' </summary>
    Private dbErrMessage As String
    ''' <summary>
    ''' When True, both handlers skip the completion message box.
    ''' </summary>
    Private hideGUI As Boolean

    Private Sub btnProcessBills_Click(sender As Object, e As EventArgs) Handles btnProcessBills.Click

        ' Option Strict requires this explicit cast; a selected item of another type throws
        ' InvalidCastException.
        ProcessBills(CType(cmbSelectLocation.SelectedItem, AppClassHelper.BlazeEntity))

        If hideGUI = False And dbErrMessage = "" Then MessageBox.Show("Bills processing is completed", "Processing Complete", MessageBoxButtons.OK)

        ResetForm()

    End Sub

    Private Sub btnProcessReceipts_Click(sender As Object, e As EventArgs) Handles btnProcessReceipts.Click

        ProcessReceipts(CType(cmbSelectLocation.SelectedItem, AppClassHelper.BlazeEntity))

        If hideGUI = False And dbErrMessage = "" Then MessageBox.Show("Receipts processing is completed", "Processing Complete", MessageBoxButtons.OK)

        ResetForm()

    End Sub

    ''' <summary>
    ''' Back to the state after start: the first location chosen, then the status cleared, the
    ''' date options off and the location list set up again.
    ''' </summary>
    Private Sub ResetForm()

        cmbSelectLocation.SelectedIndex = 0
        lblQBFileStatus.ForeColor = Color.Black
        lblQBFileStatus.Text = ""
        ' Forces the cleared label to repaint immediately rather than waiting for the next paint
        ' cycle.
        lblQBFileStatus.Refresh()

        pbTrxBatch.Visible = False
        pbTrxID.Visible = False
        dtpCutoffDate.Visible = False
        dtReceipts.Visible = False
        dtBills.Visible = False
        cbSingleDate.Checked = False
        cbCutoffDate.Checked = False

        SetupLocationSelection()

    End Sub

End Class
