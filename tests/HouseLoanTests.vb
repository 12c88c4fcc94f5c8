Imports WELNONO.BL_CustInfo

Public Class HouseLoanTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_HouseLoan)
    End Sub
End Class
