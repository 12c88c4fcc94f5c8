Imports WELNONO.BL_CustInfo

Public Class SuplBillupdationTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_SuplBillupdation)
    End Sub
End Class
