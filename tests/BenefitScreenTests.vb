Imports WELNONO.BL_CustInfo

''' <summary>
''' The screen XML that the payroll and HR benefit screens share, and the branches it is checked
''' against.
''' </summary>
Friend Module BenefitXML
    Friend Const BENEFIT_CAPTIONS As String = "<CAPTIONS><CUS_tOthBnkAcct><BrId>Branch</BrId><CusId>Customer</CusId></CUS_tOthBnkAcct></CAPTIONS>"

    ''' <summary>
    ''' Operating branch 001; branch 002 granted to it for menu HR01, branch 003 only for another menu;
    ''' customer C1 and asset types SB and CA.
    ''' </summary>
    Friend Sub FnSeedBranches()
        FnNewDB()
        For Each strBrID As String In {"001", "002", "003"}
            FnAddRow("SAM_tBrMst", "BrID", strBrID)
        Next
        FnAddRow("SAM_tBrAccess", "OprBrID", "001", "BrID", "002", "MnuID", "HR01")
        FnAddRow("SAM_tBrAccess", "OprBrID", "001", "BrID", "003", "MnuID", "HR02")
        FnAddRow("CUS_tCusMst", "CusID", "C1", "BrID", "001")
        FnAddRow("CUS_tAssetTypes", "AssetType", "SB")
        FnAddRow("CUS_tAssetTypes", "AssetType", "CA")
    End Sub

    ''' <summary>
    ''' A record of the given branch and customer, posted from menu HR01 at branch 001.
    ''' </summary>
    Friend Function FnBenefitXML(ByVal strBrID As String, ByVal strCusID As String) As String
        Return <SCREEN>
                   <EVENT><evMnuId>HR01</evMnuId><evUsrId>U1</evUsrId><evUsrBrwLang>en-US</evUsrBrwLang></EVENT>
                   <TBLCONTROL><OprBrID>001</OprBrID></TBLCONTROL>
                   <CUS_tCusMst><BrID><%= strBrID %></BrID></CUS_tCusMst>
                   <CUS_tOthBnkAcct><CusId><%= strCusID %></CusId></CUS_tOthBnkAcct>
               </SCREEN>.ToString()
    End Function
End Module

''' <summary>
''' Each payroll and HR benefit screen: a known customer on a branch that the operator may act on
''' for the menu passes; a branch that it may not gets V025, after which the same object passes the
''' first record again without the old message; an unknown customer gets V002; a record without its
''' customer tables throws; a grid of known asset types passes and one with an unknown type gets V002.
''' </summary>
Public Class BenefitScreenTests
    Private Sub FnAssertChecks(ByVal fnScreen As Func(Of Object))
        FnSeedBranches()
        Dim objScreen As Object = fnScreen()
        objScreen.ScrXmlCaption = BENEFIT_CAPTIONS
        Assert.Equal("-1", CStr(objScreen.FnRecValdtn("U1", FnBenefitXML("002", "C1"))(0)))
        Dim arrRet() As String = objScreen.FnRecValdtn("U1", FnBenefitXML("003", "C1"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Branch does not exist", arrRet(1))
        arrRet = objScreen.FnRecValdtn("U1", FnBenefitXML("002", "C1"))
        Assert.Equal({"-1", Nothing, Nothing}, arrRet)
        arrRet = fnScreen().FnRecValdtn("U1", FnBenefitXML("002", "C9"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002"}, FnMsgNos(arrRet(1)))
        Assert.ThrowsAny(Of Exception)(Function() fnScreen().FnRecValdtn("U1", FnGridXML("SAM_tAddDetl", "AssetType", "SB")))
        Assert.Equal("-1", CStr(fnScreen().FnRecordValidation("U1", FnGridXML("SAM_tAddDetl", "AssetType", "SB", "CA"))(0)))
        arrRet = fnScreen().FnRecordValidation("U1", FnGridXML("SAM_tAddDetl", "AssetType", "SB", "ZZ"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002"}, FnMsgNos(arrRet(1)))
    End Sub

    <Fact>
    Public Sub ConsolidatePayChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_ConsolidatePAy)
    End Sub

    <Fact>
    Public Sub DAdetailsChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_DAdetails)
    End Sub

    <Fact>
    Public Sub EmpCareerChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_EmpCareer)
    End Sub

    <Fact>
    Public Sub EmpExitChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_EmpExit)
    End Sub

    <Fact>
    Public Sub EmpLeaveChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_EmpLeave)
    End Sub

    <Fact>
    Public Sub IncomeTaxChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_IncomeTax)
    End Sub

    <Fact>
    Public Sub LICChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_LIC)
    End Sub

    <Fact>
    Public Sub MDDAdetaiChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl__MDDAdetai)
    End Sub

    <Fact>
    Public Sub MedBenefitChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_MedBenefit)
    End Sub

    <Fact>
    Public Sub MonBenefitChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_MonBenefit)
    End Sub

    <Fact>
    Public Sub PerBenefitChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_PerBenefit)
    End Sub

    <Fact>
    Public Sub ProfessionalTaxChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_ProfessionalTax)
    End Sub

    <Fact>
    Public Sub SSLIntChecksBranchCustomerAndGrid()
        FnAssertChecks(Function() New clsBl_SSLInt)
    End Sub
End Class
