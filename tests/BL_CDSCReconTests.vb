Imports WELNONO.BL_CustInfo

Public Class BL_CDSCReconTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New BL_CDSCRecon)
    End Sub
End Class
