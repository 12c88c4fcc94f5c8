Imports WELNONO.BL_CustInfo

Public Class SupplementaryTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_Supplementary)
    End Sub
End Class
