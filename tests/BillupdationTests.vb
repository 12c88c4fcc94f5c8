Imports WELNONO.BL_CustInfo

Public Class BillupdationTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_Billupdation)
    End Sub
End Class
