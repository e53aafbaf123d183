Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Friend Sub ProcessReceipts(be As BlazeEntity)
    End Sub

    Friend Sub ProcessBills(be As BlazeEntity)
    End Sub

End Class
