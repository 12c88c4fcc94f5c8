Imports WELNONO.CustInfo.BL

''' <summary>
''' The screen XML of the account-opening screens, whose TBLCONTROL.BOXML business XML holds the
''' headers of branch, product and account that they check, and the rows they are checked against.
''' </summary>
Friend Module AcctHdrXML
    ''' <summary>
    ''' Branches 001 (the operator's) and 002, product P1 (Savings), account A1 of 001/P1 and A2 of
    ''' 002/P1; no grant lets 001 act on 002.
    ''' </summary>
    Friend Sub FnSeedAcctHdr()
        FnNewDB()
        FnAddRow("SAM_tBrMst", "BrID", "001", "BrName", "Main")
        FnAddRow("SAM_tBrMst", "BrID", "002", "BrName", "North")
        FnAddRow("SAM_tPrdMst", "PrdID", "P1", "PrdName", "Savings")
        FnAddRow("SAM_tAcctMst", "BrID", "001", "PrdID", "P1", "AcctID", "A1")
        FnAddRow("SAM_tAcctMst", "BrID", "002", "PrdID", "P1", "AcctID", "A2")
    End Sub

    ''' <summary>
    ''' A screen XML of menu strMnuID whose business XML has one record per header "BrID|PrdID|AcctID";
    ''' its first table carries the maturity date strMatDt; the business date is back-dated to 2000-01-02.
    ''' </summary>
    Friend Function FnAcctXML(ByVal strMnuID As String, ByVal strMatDt As String, ByVal ParamArray arrHdrs() As String) As String
        Dim xmlBsns As New XElement("BOXML", arrHdrs.Select(Function(strHdr) Split(strHdr, "|")).Select(
            Function(arrKey) <DEP_tAcct><BrID><%= arrKey(0) %></BrID><PrdID><%= arrKey(1) %></PrdID><AcctID><%= arrKey(2) %></AcctID><Amount>100</Amount></DEP_tAcct>))
        Return <SCREEN>
                   <EVENT><evMnuId><%= strMnuID %></evMnuId><evUsrId>U1</evUsrId><evBusnsDt>2000-01-02</evBusnsDt><evUsrBrwLang>en-US</evUsrBrwLang></EVENT>
                   <DEP_tAcct><MatDt><%= strMatDt %></MatDt></DEP_tAcct>
                   <TBLCONTROL><OprBrId>001</OprBrId><HdrCnt><%= arrHdrs.Length %></HdrCnt><BOXML><%= xmlBsns.ToString() %></BOXML></TBLCONTROL>
               </SCREEN>.ToString()
    End Function
End Module

''' <summary>
''' Each screen that checks the headers of its business XML: a header whose branch, product and
''' account exist passes; an unknown account or product fails with V015 or V009; a branch that the
''' operator may not act on fails with V012; a maturity date before the business date fails the record.
''' </summary>
Public Class AcctHdrScreenTests
    Private Sub FnAssertHeaders(ByVal objScreen As Object)
        FnSeedAcctHdr()
        Dim arrRet() As String = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P1|A1"), "001")
        Assert.Equal("-1", arrRet(0))
        Assert.Empty(FnMsgNos(arrRet(1)))
        arrRet = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P1|A1", "001|P1|A9"), "001")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V015"}, FnMsgNos(arrRet(1)))
        arrRet = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P9|A1"), "001")
        Assert.Equal({"V009", "V015"}, FnMsgNos(arrRet(1)))
        ' Account A3 is on file under product P9, which the product master lacks: V009 only.
        FnAddRow("SAM_tAcctMst", "BrID", "001", "PrdID", "P9", "AcctID", "A3")
        arrRet = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "001|P9|A3"), "001")
        Assert.Equal({"V009"}, FnMsgNos(arrRet(1)))
        ' Branch 002 is not granted to operator 001: V012 only; the good row after it adds nothing.
        arrRet = objScreen.FnKeyFieldValdtion("U1", FnAcctXML("DEP01", "", "002|P1|A2", "001|P1|A1"), "001")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V012"}, FnMsgNos(arrRet(1)))
        arrRet = objScreen.FnRecordValdtion(FnAcctXML("", "2000-01-01"))
        Assert.Equal("0", arrRet(0))
        arrRet = objScreen.FnRecordValdtion(FnAcctXML("", "2999-12-31"))
        Assert.Equal("-1", arrRet(0))
        ' After the back-dated business date, though before the server's date: passes.
        arrRet = objScreen.FnRecordValdtion(FnAcctXML("", "2000-01-03"))
        Assert.Equal("-1", arrRet(0))
    End Sub

    <Fact>
    Public Sub SalesChecksEveryHeaderAndTheMaturityDate()
        FnAssertHeaders(New BL_Sales)
    End Sub

    <Fact>
    Public Sub CCRPritaLixChecksEveryHeaderAndTheMaturityDate()
        FnAssertHeaders(New BL_CCRPritaLix)
    End Sub

    <Fact>
    Public Sub Cus_TaxDeductionChecksEveryHeaderAndTheMaturityDate()
        FnAssertHeaders(New BL_Cus_TaxDeduction)
    End Sub

    <Fact>
    Public Sub MultiInstrumentIssuanceChecksEveryHeaderAndTheMaturityDate()
        FnAssertHeaders(New BL_MultiInstrumentIssuance)
    End Sub

    <Fact>
    Public Sub MutualFundOpeningChecksEveryHeaderAndTheMaturityDate()
        FnAssertHeaders(New BL_MutualFundOpening)
    End Sub

    <Fact>
    Public Sub PritaLixChecksEveryHeaderAndTheMaturityDate()
        FnAssertHeaders(New BL_PritaLix)
    End Sub

    <Fact>
    Public Sub IBUserCreationChecksEveryHeaderAndTheMaturityDate()
        Dim objScreen As New WELNONO.BL_CustInfo.BL_IBUserCreation
        FnAssertHeaders(objScreen)
        Assert.Equal("-1", objScreen.FnKeyvaldtn("U1", FnAcctXML("IB01", ""))(0))
        Assert.Equal("-1", objScreen.FnChkExists("U1", FnAcctXML("IB01", ""))(0))
    End Sub

    <Fact>
    Public Sub IBUserCreationPWDChecksEveryHeaderAndTheMaturityDate()
        Dim objScreen As New WELNONO.BL_CustInfo.BL_IBUserCreationPWD
        FnAssertHeaders(objScreen)
        Assert.Equal("-1", objScreen.FnKeyvaldtn("U1", FnAcctXML("IB01", ""))(0))
        Assert.Equal("-1", objScreen.FnChkExists("U1", FnAcctXML("IB01", ""))(0))
    End Sub

    <Fact>
    Public Sub DivCalcChecksEveryHeaderAndTheMaturityDate()
        FnAssertHeaders(New WELNONO.INTACCTS.BL.ClsBL_DivCalc)
    End Sub
End Class
