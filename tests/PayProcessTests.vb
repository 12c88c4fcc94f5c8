Imports WELNONO.BL_CustInfo

Public Class PayProcessTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_PayProcess)
    End Sub
End Class
