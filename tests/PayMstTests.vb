Imports WELNONO.BL_CustInfo

Public Class PayMstTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_PayMst)
    End Sub
End Class
