Imports WELNONO.BL_CustInfo

Public Class BL_OthBnkAcctTests
    ''' <summary>
    ''' Seeds the customer and asset type SB. DETAIL_CAPTIONS supply the caption texts used in the
    ''' messages.
    ''' </summary>
    Private Function FnScreen() As BL_OthBnkAcct
        FnSeedCustomer()
        FnAddRow("CUS_tAssetTypes", "AssetType", "SB")
        Return New BL_OthBnkAcct With {.ScrXmlCaption = DETAIL_CAPTIONS}
    End Function

    ''' <summary>
    ''' Status "1" means a row for branch 001 and C1 is already saved in CUS_tOthBnkAcct. That call
    ''' uses a fresh object without captions, so its answer does not depend on earlier calls.
    ''' </summary>
    <Fact>
    Public Sub UnknownCustomerFailsAndGoodCustomerPasses()
        Dim objScreen As BL_OthBnkAcct = FnScreen()
        Dim arrRet() As String = objScreen.FnRecValdtn("U1", FnDetailXML("CUS_tOthBnkAcct", "C9"))
        Assert.Equal("0", arrRet(0))
        Assert.Contains("Customer is not valid.", arrRet(1))
        Assert.Equal("-1", objScreen.FnRecValdtn("U1", FnDetailXML("CUS_tOthBnkAcct", "C1"))(0))
        FnAddRow("CUS_tOthBnkAcct", "BrID", "001", "CusID", "C1")
        Assert.Equal("1", New BL_OthBnkAcct().FnRecValdtn("U1", FnDetailXML("CUS_tOthBnkAcct", "C1"))(0))
    End Sub

    ''' <summary>
    ''' The record must arrive as CUS_tOthBnkAcct; a CUS_tExpenses record makes the check throw.
    ''' </summary>
    <Fact>
    Public Sub MissingRecordTableThrows()
        Assert.ThrowsAny(Of Exception)(Function() FnScreen().FnRecValdtn("U1", FnDetailXML("CUS_tExpenses", "C1")))
    End Sub

    ''' <summary>
    ''' Each grid AssetType is looked up in CUS_tAssetTypes. SB is known, and ZZ gets V002 with the
    ''' value appended after the message.
    ''' </summary>
    <Fact>
    Public Sub UnknownAssetTypeFails()
        Dim objScreen As BL_OthBnkAcct = FnScreen()
        Dim arrRet() As String = objScreen.FnRecordValidation("U1", FnGridXML("SAM_tAddDetl", "AssetType", "SB", "ZZ"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Asset type is not valid. ZZ", arrRet(1))
        Assert.Equal("-1", objScreen.FnRecordValidation("U1", FnGridXML("SAM_tAddDetl", "AssetType", "SB"))(0))
    End Sub
End Class
