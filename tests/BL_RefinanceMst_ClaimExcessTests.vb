Imports WELNONO.BL_CustInfo

Public Class BL_RefinanceMst_ClaimExcessTests
    <Fact>
    Public Sub ParsedMessagePasses()
        Assert.Equal("-1", New BL_RefinanceMst_ClaimExcess().FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><BrID>001</BrID><AcctID>L1</AcctID></TBLCONTROL>"))(0))
    End Sub
End Class
