Imports WELNONO.BL_CustInfo

Public Class BL_RefinanceClosureTests
    <Fact>
    Public Sub ParsedMessagePasses()
        Assert.Equal("-1", New BL_RefinanceClosure().FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><BrID>001</BrID><AcctID>L1</AcctID></TBLCONTROL>"))(0))
    End Sub
End Class
