Imports WELNONO.BL_CustInfo

Public Class LoanRecoveryTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_LoanRecovery)
    End Sub
End Class
