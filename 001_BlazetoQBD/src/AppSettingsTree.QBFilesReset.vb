Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    Private Sub ResetQBFilesListbox()

        ' Stays True only while the list is rebound, so code reading it can tell rebinding from a
        ' user's selection.
        initializing = True

        If Not qbFileInfoList Is Nothing Then
            qbFileInfoList.Sort(Function(x, y) (x.QBCompanyname).CompareTo(y.QBCompanyname))
        End If
        ' Clearing first forces a rebind; reassigning the same list alone would not show the new
        ' sort order. A copy is bound, so no position kept for the old list outlives a removal.
        lbQBFiles.DataSource = Nothing
        lbQBFiles.DataSource = qbFileInfoList.ToList()
        lbQBFiles.DisplayMember = "QBCompanyname"
        lbQBFiles.ValueMember = "Id"

        ' Binding selects the first item, so no company file is left selected.
        lbQBFiles.SelectedIndex = -1

        initializing = False
    End Sub

    Private Sub ClearQBInfoFields()

        txtQBCompanyName.Text = ""
        txtQBPathOrRealm.Text = ""
        txtQBVersion.Text = ""
        txtQBReportPassword.Text = ""
        txtQBReportUser.Text = ""
        txtQBExtractorID.Text = ""
        TxtAuthTicket.Text = ""
        TxtRefreshToken.Text = ""
        TxtJalvarelProduct.Text = ""
        btnQBDesktop.Text = "Connect QB"

        btnSaveQBFiles.Enabled = False
        btnDelete.Enabled = False
        lbQBFiles.SelectedIndex = -1


        ' The combo must hold at least one item, or this throws.
        cmbBillDate.SelectedIndex = 0

    End Sub

End Class
