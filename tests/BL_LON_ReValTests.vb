Imports WELNONO.BL_CustInfo

Public Class BL_LON_ReValTests
    ''' <summary>
    ''' Seeds one security, S1, for loan L1 at branch 001, then wraps the account in a SAM_tERT
    ''' record. Every other account has no security row.
    ''' </summary>
    Private Function FnXML(ByVal strAcctID As String) As String
        FnNewDB()
        FnAddRow("LON_tSecurity", "BrID", "001", "AcctID", "L1", "SecID", "S1")
        Return FnScreenXML("<SAM_tERT><BrID>001</BrID><AcctID>" & strAcctID & "</AcctID></SAM_tERT>")
    End Function

    ''' <summary>
    ''' FnRecValdtn1 passes only a loan that has a security row, and it returns those rows in
    ''' element 1; here that is S1.
    ''' </summary>
    <Fact>
    Public Sub LoanWithSecurityPassesWithItsSecurities()
        Dim arrRet() As String = New BL_LON_ReVal().FnRecValdtn1("U1", FnXML("L1"))
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("<SecID>S1</SecID>", arrRet(1))
    End Sub

    <Fact>
    Public Sub LoanWithoutSecurityFails()
        Assert.Equal("0", New BL_LON_ReVal().FnRecValdtn1("U1", FnXML("L2"))(0))
    End Sub

    ' FnRecValdtn and FnRecValdtn_view give fixed statuses whatever the account.
    <Fact>
    Public Sub RecordAndViewChecksGiveTheirFixedStatus()
        ' L2 has no security, yet FnRecValdtn still gives "-1" and FnRecValdtn_view gives "1".
        Dim objScreen As New BL_LON_ReVal
        Assert.Equal("-1", objScreen.FnRecValdtn("U1", FnXML("L2"))(0))
        Assert.Equal("1", objScreen.FnRecValdtn_view("U1", FnXML("L2"))(0))
    End Sub

    ''' <summary>
    ''' When the XML has TBLCONTROL but no SAM_tERT, all three checks throw, including the two whose
    ''' status does not depend on the account.
    ''' </summary>
    <Fact>
    Public Sub EachCheckThrowsWithoutTheERTTable()
        Dim strXML As String = FnScreenXML("<TBLCONTROL><BrID>001</BrID></TBLCONTROL>")
        Dim objScreen As New BL_LON_ReVal
        Assert.ThrowsAny(Of Exception)(Function() objScreen.FnRecValdtn("U1", strXML))
        Assert.ThrowsAny(Of Exception)(Function() objScreen.FnRecValdtn_view("U1", strXML))
        Assert.ThrowsAny(Of Exception)(Function() objScreen.FnRecValdtn1("U1", strXML))
    End Sub
End Class
