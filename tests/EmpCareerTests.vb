Imports WELNONO.BL_CustInfo

Public Class EmpCareerTests
    <Fact>
    Public Sub BranchNotGrantedForTheMenuFailsWithV025()
        FnSeedBranches()
        Dim objScreen As New clsBl_EmpCareer With {.ScrXmlCaption = BENEFIT_CAPTIONS}
        Dim arrRet() As String = objScreen.FnRecValdtn("U1", FnBenefitXML("002"))
        Assert.Equal("-1", arrRet(0))
        Assert.DoesNotContain("V025", arrRet(1) & "")
        arrRet = objScreen.FnRecValdtn("U1", FnBenefitXML("003"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Equal("-1", objScreen.FnRecordValidation("U1", FnBenefitXML("002"))(0))
    End Sub
End Class
