Imports WELNONO.BL_CustInfo

Public Class TransferDetlTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_TransferDetl)
    End Sub
End Class
