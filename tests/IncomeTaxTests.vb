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

Public Class IncomeTaxTests
    <Fact>
    Public Sub BranchNotGrantedForTheMenuFailsWithV025()
        FnSeedBranches()
        Dim objScreen As New clsBl_IncomeTax With {.ScrXmlCaption = BENEFIT_CAPTIONS}
        Dim arrRet() As String = objScreen.FnRecValdtn("U1", FnBenefitXML("002"))
        Assert.Equal("-1", arrRet(0))
        Assert.DoesNotContain("V025", arrRet(1) & "")
        arrRet = objScreen.FnRecValdtn("U1", FnBenefitXML("003"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Branch does not exist", arrRet(1))
        Assert.Equal("-1", objScreen.FnRecordValidation("U1", FnBenefitXML("002"))(0))
    End Sub
End Class
