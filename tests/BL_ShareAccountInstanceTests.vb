Imports WELNONO.BL_CustInfo

Public Class BL_ShareAccountInstanceTests
    ''' <summary>
    ''' Builds a CUS_tShrAcctMst record with BrID and AcType given as XML literals. AcType defaults
    ''' to A, which FnScreen seeds as a known account type.
    ''' </summary>
    Private Function FnShareXML(ByVal strBrID As String, ByVal strCusID As String, Optional ByVal strAcType As String = "A") As String
        Return FnDetailXML("CUS_tShrAcctMst", strCusID, <BrID><%= strBrID %></BrID>, <AcType><%= strAcType %></AcType>)
    End Function

    ''' <summary>
    ''' Seeds the customer and account type A, and returns an object with DETAIL_CAPTIONS.
    ''' </summary>
    Private Function FnScreen() As BL_ShareAccountInstance
        FnSeedCustomer()
        FnAddRow("CUS_tAcTypes", "AcType", "A")
        Return New BL_ShareAccountInstance With {.ScrXmlCaption = DETAIL_CAPTIONS}
    End Function

    ''' <summary>
    ''' Branch 009 and customer C9 fail together in one answer. The good record then passes on the
    ''' same object with element 1 Nothing.
    ''' </summary>
    <Fact>
    Public Sub UnknownBranchAndCustomerFailThenGoodOnePasses()
        Dim objScreen As BL_ShareAccountInstance = FnScreen()
        Dim arrRet() As String = objScreen.FnRecValdtn("U1", FnShareXML("009", "C9"))
        Assert.Equal("0", arrRet(0))
        Assert.Contains("Branch is not valid.", arrRet(1))
        Assert.Contains("Customer is not valid.", arrRet(1))
        arrRet = objScreen.FnRecValdtn("U1", FnShareXML("001", "C1"))
        Assert.Equal("-1", arrRet(0))
        Assert.Null(arrRet(1))
    End Sub

    ''' <summary>
    ''' A record sent as CUS_tExpenses instead of CUS_tShrAcctMst makes the check throw.
    ''' </summary>
    <Fact>
    Public Sub MissingShareTableThrows()
        Assert.ThrowsAny(Of Exception)(Function() FnScreen().FnRecValdtn("U1", FnDetailXML("CUS_tExpenses", "C1")))
    End Sub

    ''' <summary>
    ''' FnScreen is called only for its seeding; both checks use fresh objects without captions.
    ''' Once a share account row for 001 and C1 is saved, the status changes from "-1" to "1".
    ''' </summary>
    <Fact>
    Public Sub GoodShareAccountPassesAndSavedOneGives1()
        FnScreen()
        Assert.Equal("-1", New BL_ShareAccountInstance().FnRecValdtn("U1", FnShareXML("001", "C1"))(0))
        FnAddRow("CUS_tShrAcctMst", "BrID", "001", "CusID", "C1")
        Assert.Equal("1", New BL_ShareAccountInstance().FnRecValdtn("U1", FnShareXML("001", "C1"))(0))
    End Sub

    ''' <summary>
    ''' FnRecordValidation looks up AcType in CUS_tAcTypes. Q is unknown and gets V002 with the
    ''' Account type message, while the default A passes.
    ''' </summary>
    <Fact>
    Public Sub UnknownAccountTypeFailsWithV002()
        Dim objScreen As BL_ShareAccountInstance = FnScreen()
        Dim arrRet() As String = objScreen.FnRecordValidation("U1", FnShareXML("001", "C1", "Q"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Account type is not valid.", arrRet(1))
        Assert.Equal("-1", objScreen.FnRecordValidation("U1", FnShareXML("001", "C1"))(0))
    End Sub
End Class
