Imports WELNONO.BL_CustInfo

Public Class SurrenderLevTests
    <Fact>
    Public Sub CustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_SurrenderLev)
    End Sub
End Class
