Public Class CheckinTests

    <Fact>
    Public Sub CheckInThatNoServiceAnswersReturnsFalse()
        Assert.False(APIHelper.CheckinModule.GeneralProductActivity("Company", 7, False, "Entity", "http://localhost:1"))
    End Sub

End Class
