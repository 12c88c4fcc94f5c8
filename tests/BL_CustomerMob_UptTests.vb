Imports WELNONO.BL_CustInfo

Public Class BL_CustomerMob_UptTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New BL_CustomerMob_Upt)
    End Sub
End Class
