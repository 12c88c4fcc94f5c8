Imports WELNONO.BL_CustInfo

Public Class BL_DDReconciliationTests
    Private Function FnValidate(ByVal strBrID As String) As String()
        FnNewDB()
        FnAddRow("SAM_tBrMst", "BrID", "001")
        FnAddRow("SAM_tBrMst", "BrID", "002")
        Dim objScreen As New BL_DDReconciliation With {.ScrXmlCaption = "<CAPTIONS><TBLCONTROL><BrID>Branch</BrID></TBLCONTROL></CAPTIONS>"}
        Return objScreen.FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><BrID>" & strBrID & "</BrID></TBLCONTROL>"))
    End Function

    <Fact>
    Public Sub OwnBranchPasses()
        Assert.Equal("-1", FnValidate("001")(0))
    End Sub

    <Fact>
    Public Sub BranchWithoutAccessFailsWithV025()
        Dim arrRet() As String = FnValidate("002")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Branch does not exist", arrRet(1))
    End Sub
End Class
