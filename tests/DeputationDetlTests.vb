Imports WELNONO.BL_CustInfo

Public Class DeputationDetlTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_DeputationDetl)
    End Sub
End Class
