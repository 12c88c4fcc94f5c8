Imports WELNONO.BL_CustInfo

Public Class BL_SrcofIncomeTests
    Private Function FnValidate(ByVal strCusID As String) As String()
        Return New BL_SrcofIncome With {.ScrXmlCaption = DETAIL_CAPTIONS}.FnRecValdtn("U1", FnDetailXML("CUS_tSrcofIncome", strCusID))
    End Function

    <Fact>
    Public Sub UnknownCustomerFailsWithV002()
        FnSeedCustomer()
        Dim objScreen As New BL_SrcofIncome With {.ScrXmlCaption = DETAIL_CAPTIONS}
        Dim arrRet() As String = objScreen.FnRecValdtn("U1", FnDetailXML("CUS_tSrcofIncome", "C9"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Customer is not valid.", arrRet(1))
        ' The failure leaves nothing behind for a good customer on the same object.
        arrRet = objScreen.FnRecValdtn("U1", FnDetailXML("CUS_tSrcofIncome", "C1"))
        Assert.Equal("-1", arrRet(0))
        Assert.Null(arrRet(1))
    End Sub

    <Fact>
    Public Sub MissingRecordTableThrows()
        Assert.ThrowsAny(Of Exception)(Function() New BL_SrcofIncome().FnRecValdtn("U1", FnDetailXML("CUS_tExpenses", "C1")))
    End Sub

    ' A customer with no saved record passes with "-1"; one with a saved record gives "1" and its row.
    <Fact>
    Public Sub GoodCustomerPassesAndSavedRecordGives1()
        FnSeedCustomer()
        Assert.Equal("-1", FnValidate("C1")(0))
        FnAddRow("CUS_tSrcofIncome", "BrID", "001", "CusID", "C1")
        Dim arrRet() As String = FnValidate("C1")
        Assert.Equal("1", arrRet(0))
        Assert.Contains("<CusID>C1</CusID>", arrRet(1))
    End Sub
End Class
