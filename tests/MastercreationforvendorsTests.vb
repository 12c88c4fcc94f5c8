Imports WELNONO.BL_CustInfo

Public Class MastercreationforvendorsTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New ClsBL_Mastercreationforvendors)
    End Sub
End Class
