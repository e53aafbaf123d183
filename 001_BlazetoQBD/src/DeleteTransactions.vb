Public Class DeleteTransactions
    Inherits Form
    Friend Sub LoadSettings()
    End Sub
End Class
