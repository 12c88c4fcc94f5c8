Imports WELNONO.CUS.BL

Public Class BL_CusInstLdgrTests
    <Fact>
    Public Sub KeyFieldsCheckBranchProductAndAccountOfEveryHeader()
        FnSeedAcctHdr()
        Dim objScreen As New BL_CusInstLdgr
        Dim arrRet() As String = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P1|A1", "002|P1|A2"), "001")
        Assert.Equal("-1", arrRet(0))
        Assert.Empty(FnMsgNos(arrRet(1)))
        arrRet = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P1|A1", "001|P1|A9"), "001")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V015"}, FnMsgNos(arrRet(1)))
        Assert.Equal({"V009", "V015"}, FnMsgNos(objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P9|A1"), "001")(1)))
        ' This screen checks only that the branch is configured, not the operator's access to it;
        ' an unconfigured branch whose product and account are valid fails with V012 alone.
        FnAddRow("SAM_tAcctMst", "BrID", "009", "PrdID", "P1", "AcctID", "A1")
        arrRet = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "009|P1|A1", "001|P1|A1"), "001")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V012"}, FnMsgNos(arrRet(1)))
    End Sub

    <Fact>
    Public Sub PastMaturityDateFailsTheRecord()
        Dim objScreen As New BL_CusInstLdgr
        Assert.Equal("0", objScreen.FnRecordValdtion(FnAcctXML("", "2000-01-01"))(0))
        Assert.Equal("-1", objScreen.FnRecordValdtion(FnAcctXML("", "2999-12-31"))(0))
        ' Compared with the back-dated business date 2000-01-02, not with the server's date.
        Assert.Equal("-1", objScreen.FnRecordValdtion(FnAcctXML("", "2000-01-03"))(0))
    End Sub
End Class
