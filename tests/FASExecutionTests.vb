Imports WELNONO.BL_CustInfo

Public Class FASExecutionTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_FASExecution)
    End Sub
End Class
