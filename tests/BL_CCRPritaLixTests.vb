Imports WELNONO.CustInfo.BL

Public Class BL_CCRPritaLixTests
    <Fact>
    Public Sub KeyFieldsCheckBranchProductAndAccountOfEveryHeader()
        FnSeedAcctHdr()
        Dim objScreen As New BL_CCRPritaLix
        Dim arrRet() As String = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P1|A1"), "001")
        Assert.Equal("-1", arrRet(0))
        Assert.Empty(FnMsgNos(arrRet(1)))
        arrRet = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P1|A1", "001|P1|A9"), "001")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V015"}, FnMsgNos(arrRet(1)))
        Assert.Equal({"V009", "V015"}, FnMsgNos(objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P9|A1"), "001")(1)))
        ' Branch 002 exists but is not granted to operator 001; the failure also flags the later checks.
        arrRet = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "002|P1|A2"), "001")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V012", "V009", "V015"}, FnMsgNos(arrRet(1)))
    End Sub

    <Fact>
    Public Sub PastMaturityDateFailsTheRecord()
        Dim objScreen As New BL_CCRPritaLix
        Assert.Equal("0", objScreen.FnRecordValdtion(FnAcctXML("", "2000-01-01"))(0))
        Assert.Equal("-1", objScreen.FnRecordValdtion(FnAcctXML("", "2999-12-31"))(0))
    End Sub
End Class
