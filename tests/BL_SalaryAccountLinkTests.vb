Imports WELNONO

Public Class BL_SalaryAccountLinkTests
    ''' <summary>
    ''' Seeds branch 001, product P1, and employees E1 (payout product P1) and E2 (payout product
    ''' P9, which is not in SAM_tPrdMst). The record carries BranchID, EmployeeID and account type
    ''' SB.
    ''' </summary>
    Private Function FnValidate(ByVal strBrID As String, ByVal strEmpID As String) As String()
        FnNewDB()
        FnAddRow("SAM_tBrMst", "BrID", "001")
        FnAddRow("SAM_tPrdMst", "PrdID", "P1")
        FnAddRow("PAY_tEmpMst", "EmpId", "E1", "PayoutPrdID", "P1")
        FnAddRow("PAY_tEmpMst", "EmpId", "E2", "PayoutPrdID", "P9")
        Return New BL_SalaryAccountLink().FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><BranchID>" & strBrID & "</BranchID><EmployeeID>" & strEmpID &
            "</EmployeeID><AccountType>SB</AccountType></TBLCONTROL>"))
    End Function

    <Fact>
    Public Sub OwnBranchAndPayoutProductPass()
        ' A passing record returns "-1" and leaves element 1 Nothing.
        Dim arrRet() As String = FnValidate("001", "E1")
        Assert.Equal("-1", arrRet(0))
        Assert.Null(arrRet(1))
    End Sub

    ' Both checks run, so one answer carries both messages.
    <Fact>
    Public Sub OtherBranchAndUnknownPayoutProductFailWithV012AndV009()
        ' Branch 009 gives V012 and E2's payout product P9 gives V009, in that order, so the
        ' messages follow the order of the checks.
        Dim arrRet() As String = FnValidate("009", "E2")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V012", "V009"}, FnMsgNos(arrRet(1)))
    End Sub
End Class
