Imports WELNONO.BL_CustInfo

Public Class LoanMasterTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_LoanMaster)
    End Sub
End Class
