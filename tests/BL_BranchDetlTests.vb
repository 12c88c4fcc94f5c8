Imports WELNONO.BL_CustInfo

Public Class BL_BranchDetlTests
    ' The key and exists checks look nothing up and pass; the checksum check fails when another
    ' customer (C1) holds the screen's checksum and passes for C1 itself.
    <Fact>
    Public Sub ChkSumOfAnotherCustomerFailsWithV091()
        FnSeedCustomer()
        Dim objScreen As New BL_BranchDetl
        Assert.Equal("-1", objScreen.FnKeyvaldtn("U1", FnTblControlXML())(0))
        Assert.Equal("-1", objScreen.FnChkExists("U1", FnTblControlXML())(0))
        Dim arrRet() As String = objScreen.FnChkSum("U1", FnTblControlXML(), "C2", False)
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V091"}, FnMsgNos(arrRet(1)))
        Assert.Equal("-1", objScreen.FnChkSum("U1", FnTblControlXML(), "C1", False)(0))
    End Sub
End Class
