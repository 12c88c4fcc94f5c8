Imports WELNONO.BL_CustInfo

Public Class BL_SrcofExpensesTests
    ''' <summary>
    ''' Builds a new object with DETAIL_CAPTIONS on every call, so nothing carries over between
    ''' calls. It does no seeding of its own.
    ''' </summary>
    Private Function FnValidate(ByVal strCusID As String) As String()
        Return New BL_SrcofExpenses With {.ScrXmlCaption = DETAIL_CAPTIONS}.FnRecValdtn("U1", FnDetailXML("CUS_tExpenses", strCusID))
    End Function

    <Fact>
    Public Sub UnknownCustomerFailsWithV002()
        ' Seeds before building the object; the same object is then reused for C9 and C1.
        FnSeedCustomer()
        Dim objScreen As New BL_SrcofExpenses With {.ScrXmlCaption = DETAIL_CAPTIONS}
        Dim arrRet() As String = objScreen.FnRecValdtn("U1", FnDetailXML("CUS_tExpenses", "C9"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Customer is not valid.", arrRet(1))
        ' The failure leaves nothing behind for a good customer on the same object.
        arrRet = objScreen.FnRecValdtn("U1", FnDetailXML("CUS_tExpenses", "C1"))
        Assert.Equal("-1", arrRet(0))
        Assert.Null(arrRet(1))
    End Sub

    <Fact>
    Public Sub MissingRecordTableThrows()
        ' A CUS_tSrcofIncome record sent to the expenses screen makes the check throw.
        Assert.ThrowsAny(Of Exception)(Function() New BL_SrcofExpenses().FnRecValdtn("U1", FnDetailXML("CUS_tSrcofIncome", "C1")))
    End Sub

    ''' <summary>
    ''' The status moves from "-1" to "1" once a CUS_tExpenses row for branch 001 and C1 is saved.
    ''' </summary>
    <Fact>
    Public Sub GoodCustomerPassesAndSavedRecordGives1()
        FnSeedCustomer()
        Assert.Equal("-1", FnValidate("C1")(0))
        FnAddRow("CUS_tExpenses", "BrID", "001", "CusID", "C1")
        Assert.Equal("1", FnValidate("C1")(0))
    End Sub
End Class
