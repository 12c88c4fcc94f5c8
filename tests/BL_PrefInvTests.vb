Imports WELNONO.BL_CustInfo

Public Class BL_PrefInvTests
    ''' <summary>
    ''' Seeds the customer and two known investments, FD and MF.
    ''' </summary>
    Private Function FnScreen() As BL_PrefInv
        FnSeedCustomer()
        FnAddRow("CUS_tPrefInvestments", "InvShrtDescr", "FD")
        FnAddRow("CUS_tPrefInvestments", "InvShrtDescr", "MF")
        Return New BL_PrefInv With {.ScrXmlCaption = DETAIL_CAPTIONS}
    End Function

    ''' <summary>
    ''' The record table here is CUS_tMemPrefInvestments. Once a row for branch 001 and C1 is saved,
    ''' a fresh object returns "1".
    ''' </summary>
    <Fact>
    Public Sub UnknownCustomerFailsAndGoodCustomerPasses()
        Dim objScreen As BL_PrefInv = FnScreen()
        Dim arrRet() As String = objScreen.FnRecValdtn("U1", FnDetailXML("CUS_tMemPrefInvestments", "C9"))
        Assert.Equal("0", arrRet(0))
        Assert.Contains("Customer is not valid.", arrRet(1))
        Assert.Equal("-1", objScreen.FnRecValdtn("U1", FnDetailXML("CUS_tMemPrefInvestments", "C1"))(0))
        FnAddRow("CUS_tMemPrefInvestments", "BrID", "001", "CusID", "C1")
        Assert.Equal("1", New BL_PrefInv().FnRecValdtn("U1", FnDetailXML("CUS_tMemPrefInvestments", "C1"))(0))
    End Sub

    ''' <summary>
    ''' A record sent as CUS_tExpenses makes the check throw.
    ''' </summary>
    <Fact>
    Public Sub MissingRecordTableThrows()
        Assert.ThrowsAny(Of Exception)(Function() FnScreen().FnRecValdtn("U1", FnDetailXML("CUS_tExpenses", "C1")))
    End Sub

    ' An unknown investment gets V002 and a repeated one V023, each followed by its value.
    <Fact>
    Public Sub UnknownAndRepeatedInvestmentsFail()
        Dim objScreen As BL_PrefInv = FnScreen()
        ' Worked example for the grid FD, XX, FD. The first FD is known and new, XX is unknown and
        ' gets V002, and the second FD repeats and gets V023. The messages come back in row order.
        Dim arrRet() As String = objScreen.FnRecordValidation("U1", FnGridXML("TBLCONTROL", "InvShrtDescr", "FD", "XX", "FD"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002", "V023"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Investment is not valid. XX", arrRet(1))
        Assert.Contains("Investment already exists. FD", arrRet(1))
        ' Two distinct known investments pass.
        Assert.Equal("-1", objScreen.FnRecordValidation("U1", FnGridXML("TBLCONTROL", "InvShrtDescr", "FD", "MF"))(0))
    End Sub
End Class
