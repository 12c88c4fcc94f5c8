Imports WELNONO.BL_CustInfo

Public Class BrMasterTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_BrMaster)
    End Sub
End Class
