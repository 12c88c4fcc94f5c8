Imports WELNONO.BL_CustInfo

''' <summary>
''' The screen XML of the screens whose keys and checksum sit in TBLCONTROL (branch detail, asset,
''' broker, investment, ledger, depreciation, purchase and renewal screens).
''' </summary>
Friend Module TblControlXML
    ''' <summary>
    ''' A new entry (N) of branch 001 operated from 001, with every key that one of these screens
    ''' reads and the checksum CS1 that FnSeedCustomer gives customer C1.
    ''' </summary>
    Friend Function FnTblControlXML() As String
        Return <SCREEN>
                   <EVENT><evMnuId>INV01</evMnuId><evUsrId>U1</evUsrId><evLogDt>2026-12-15</evLogDt><evDateTime>2026-12-15 10:00</evDateTime>
                       <evUsrBrwLang>en-US</evUsrBrwLang><evOprtnTag>N</evOprtnTag></EVENT>
                   <TBLCONTROL><BrID>001</BrID><OprBrId>001</OprBrId><PrdID>P1</PrdID><AccountID>A1</AccountID><AssetCode>AS1</AssetCode>
                       <LedgerCode>L1</LedgerCode><FundCode>F1</FundCode><DepreCode>D1</DepreCode><CheckSum>CS1</CheckSum></TBLCONTROL>
               </SCREEN>.ToString()
    End Function
End Module

''' <summary>
''' Each screen built on the checksum lookup: the key and exists checks pass a branch the operator
''' may act on; the checksum check fails when another customer (C1) holds the screen's checksum and
''' passes for C1 itself. The purchase screens' key check refuses an unknown branch with V025.
''' </summary>
Public Class ChecksumScreenTests
    Private Sub FnAssertBranchRefused(ByVal objScreen As Object)
        Dim arrRet() As String = objScreen.FnKeyvaldtn("U1", FnTblControlXML().Replace("<BrID>001</BrID>", "<BrID>009</BrID>"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
    End Sub

    Private Sub FnAssertChecksum(ByVal objScreen As Object)
        FnSeedCustomer()
        Dim arrRet() As String = objScreen.FnKeyvaldtn("U1", FnTblControlXML())
        Assert.Equal("-1", arrRet(0))
        arrRet = objScreen.FnChkExists("U1", FnTblControlXML())
        Assert.Equal("-1", arrRet(0))
        arrRet = objScreen.FnChkSum("U1", FnTblControlXML(), "C2", False)
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V091"}, FnMsgNos(arrRet(1)))
        arrRet = objScreen.FnChkSum("U1", FnTblControlXML(), "C1", False)
        Assert.Equal("-1", arrRet(0))
    End Sub

    <Fact>
    Public Sub BL_BranchDetlChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New BL_BranchDetl)
    End Sub

    <Fact>
    Public Sub ClsBL_AssetCodeCreationChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_AssetCodeCreation)
    End Sub

    <Fact>
    Public Sub ClsBL_BrokerCodeChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_BrokerCode)
    End Sub

    <Fact>
    Public Sub ClsBL_BuyingEntryChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_BuyingEntry)
    End Sub

    <Fact>
    Public Sub ClsBL_DividendReceivedEntryChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_DividendReceivedEntry)
    End Sub

    <Fact>
    Public Sub ClsBL_LedgerEntryChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_LedgerEntry)
    End Sub

    <Fact>
    Public Sub ClsBL_MarkToMarketOfMutualFundChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_MarkToMarketOfMutualFund)
    End Sub

    <Fact>
    Public Sub ClsBL_ScripMasterChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_ScripMaster)
    End Sub

    <Fact>
    Public Sub ClsBL_depreciationMasterChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_depreciationMaster)
    End Sub

    <Fact>
    Public Sub ClsBL_PurchaseChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_Purchase)
        FnAssertBranchRefused(New ClsBL_Purchase)
    End Sub

    <Fact>
    Public Sub ClsBL_Purchase_1ChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_Purchase_1)
        FnAssertBranchRefused(New ClsBL_Purchase_1)
    End Sub

    <Fact>
    Public Sub ClsBL_RenewalChkSumOfAnotherCustomerFailsWithV091()
        FnAssertChecksum(New ClsBL_Renewal)
    End Sub
End Class
