Imports WELNONO.BL_CustInfo

Public Class BL_Cersai_BulkTests
    ' The status comes from the class's own fields, not from the code passed in.
    <Fact>
    Public Sub FreshScreenReportsNoError()
        Assert.Equal("-1", New BL_Cersai_Bulk().FnRecValdtn("U1", "C1")(0))
    End Sub
End Class
