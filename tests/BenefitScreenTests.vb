Imports WELNONO.BL_CustInfo

''' <summary>
''' The screen XML that the payroll and HR benefit screens share, and the branches it is checked
''' against.
''' </summary>
Friend Module BenefitXML
    Friend Const BENEFIT_CAPTIONS As String = "<CAPTIONS><CUS_tOthBnkAcct><BrId>Branch</BrId><CusId>Customer</CusId></CUS_tOthBnkAcct></CAPTIONS>"

    ''' <summary>
    ''' Operating branch 001; branch 002 granted to it for menu HR01, branch 003 only for another menu.
    ''' </summary>
    Friend Sub FnSeedBranches()
        FnNewDB()
        For Each strBrID As String In {"001", "002", "003"}
            FnAddRow("SAM_tBrMst", "BrID", strBrID)
        Next
        FnAddRow("SAM_tBrAccess", "OprBrID", "001", "BrID", "002", "MnuID", "HR01")
        FnAddRow("SAM_tBrAccess", "OprBrID", "001", "BrID", "003", "MnuID", "HR02")
    End Sub

    ''' <summary>
    ''' A record of the given branch, posted from menu HR01 at branch 001, with one address row.
    ''' </summary>
    Friend Function FnBenefitXML(ByVal strBrID As String) As String
        Return <SCREEN>
                   <EVENT><evMnuId>HR01</evMnuId><evUsrId>U1</evUsrId><evUsrBrwLang>en-US</evUsrBrwLang></EVENT>
                   <TBLCONTROL><OprBrID>001</OprBrID></TBLCONTROL>
                   <CUS_tCusMst><BrID><%= strBrID %></BrID></CUS_tCusMst>
                   <CUS_tOthBnkAcct><CusId></CusId></CUS_tOthBnkAcct>
                   <SAM_tAddDetl><Address_GrdXml>&lt;ROWS&gt;&lt;ROW&gt;&lt;Address&gt;1 Main Road&lt;/Address&gt;&lt;/ROW&gt;&lt;/ROWS&gt;</Address_GrdXml></SAM_tAddDetl>
               </SCREEN>.ToString()
    End Function
End Module

''' <summary>
''' Each payroll and HR benefit screen: a record on a branch that the operator may act on for the
''' menu gets no V025; one on a branch that it may not gets "0" and V025.
''' </summary>
Public Class BenefitScreenTests
    Private Sub FnAssertBranchCheck(ByVal objScreen As Object)
        FnSeedBranches()
        objScreen.ScrXmlCaption = BENEFIT_CAPTIONS
        Dim arrRet() As String = objScreen.FnRecValdtn("U1", FnBenefitXML("002"))
        Assert.Equal("-1", arrRet(0))
        Assert.DoesNotContain("V025", arrRet(1) & "")
        arrRet = objScreen.FnRecValdtn("U1", FnBenefitXML("003"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Branch does not exist", arrRet(1))
        Assert.Equal("-1", CStr(objScreen.FnRecordValidation("U1", FnBenefitXML("002"))(0)))
    End Sub

    <Fact>
    Public Sub ConsolidatePayBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_ConsolidatePAy)
    End Sub

    <Fact>
    Public Sub DAdetailsBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_DAdetails)
    End Sub

    <Fact>
    Public Sub EmpCareerBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_EmpCareer)
    End Sub

    <Fact>
    Public Sub EmpExitBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_EmpExit)
    End Sub

    <Fact>
    Public Sub EmpLeaveBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_EmpLeave)
    End Sub

    <Fact>
    Public Sub IncomeTaxBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_IncomeTax)
    End Sub

    <Fact>
    Public Sub LICBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_LIC)
    End Sub

    <Fact>
    Public Sub MDDAdetaiBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl__MDDAdetai)
    End Sub

    <Fact>
    Public Sub MedBenefitBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_MedBenefit)
    End Sub

    <Fact>
    Public Sub MonBenefitBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_MonBenefit)
    End Sub

    <Fact>
    Public Sub PerBenefitBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_PerBenefit)
    End Sub

    <Fact>
    Public Sub ProfessionalTaxBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_ProfessionalTax)
    End Sub

    <Fact>
    Public Sub SSLIntBranchNotGrantedFailsWithV025()
        FnAssertBranchCheck(New clsBl_SSLInt)
    End Sub
End Class
