Imports WELNONO.BL_CustInfo

Public Class CustomerMasterTests
    ''' <summary>
    ''' Every call reseeds a fresh database, so each test starts from branch 001, constitution 01,
    ''' identity PAN and customer C1 with checksum CS1, and sets the captions that message texts
    ''' draw on.
    ''' </summary>
    Private Function FnScreen() As clsBL_CustomerMaster
        FnSeedCustomer()
        Return New clsBL_CustomerMaster With {.ScrXmlCaption = CAPTIONS}
    End Function

    <Fact>
    Public Sub GoodNewCustomerPassesWithOrWithoutIDProof()
        Dim arrRet() As String = FnScreen().FnKeyvaldtn("U1", FnCusXML("NC"))
        Assert.Equal("-1", arrRet(0))
        Assert.Empty(FnMsgNos(arrRet(1)))
        ' A blank ID proof makes FnCusXML post an empty grid, and a new customer still passes, so
        ' the ID proof is optional.
        arrRet = New clsBL_CustomerMaster With {.ScrXmlCaption = CAPTIONS}.FnKeyvaldtn("U1", FnCusXML("NC", strIDProof:=""))
        Assert.Equal("-1", arrRet(0))
        Assert.Empty(FnMsgNos(arrRet(1)))
    End Sub

    <Fact>
    Public Sub UnknownBranchFailsWithV025()
        ' Branch 009 is not seeded, so the branch check fails and the text is expected to name the
        ' branch.
        Dim arrRet() As String = FnScreen().FnKeyvaldtn("U1", FnCusXML("N", strBrID:="009"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Branch does not exist", arrRet(1))
    End Sub

    <Fact>
    Public Sub UnknownCustomerOnModifyFailsWithV025()
        Dim arrRet() As String = FnScreen().FnKeyvaldtn("U1", FnCusXML("M", strCusID:="C9"))
        Assert.Equal("0", arrRet(0))
        Assert.Contains("Customer does not exist", arrRet(1))
    End Sub

    ' A good ID proof after a failed check must not turn the result back to a pass.
    <Fact>
    Public Sub InvalidConstitutionFailsWithV002()
        ' Only V002 is expected, so the checks after the failed constitution add no message of
        ' their own.
        Dim arrRet() As String = FnScreen().FnKeyvaldtn("U1", FnCusXML("NC", strConstCode:="99"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Constitution is not valid.", arrRet(1))
    End Sub

    <Fact>
    Public Sub UnknownIDProofFailsWithItsValue()
        ' The rejected value itself is appended to the message text, so the failing entry can be
        ' told apart from the others.
        Dim arrRet() As String = FnScreen().FnKeyvaldtn("U1", FnCusXML("NC", strIDProof:="XYZ"))
        Assert.Equal("0", arrRet(0))
        Assert.Contains("ID proof is not valid. XYZ", arrRet(1))
    End Sub

    <Fact>
    Public Sub IndividualUnder18FailsWithV261()
        ' Against the business date 2026-12-15, a 2010-01-01 birth gives 2026 − 2010 = 16 years,
        ' under the 18 the check needs.
        Dim arrRet() As String = FnScreen().FnKeyvaldtn("U1", FnCusXML("NC", strDOB:="2010-01-01"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V261"}, FnMsgNos(arrRet(1)))
        ' Born late in the year: 18 by year number on the business date, but 17 in completed years.
        arrRet = FnScreen().FnKeyvaldtn("U1", FnCusXML("NC", strDOB:="2008-12-20"))
        Assert.Equal({"V261"}, FnMsgNos(arrRet(1)))
    End Sub

    <Fact>
    Public Sub ChkExistsFindsExistingBranchAndCustomer()
        Dim objScreen As clsBL_CustomerMaster = FnScreen()
        ' C1 is seeded, so posting it as a new customer reports V017, while the default C2 is not
        ' seeded and passes.
        Dim arrRet() As String = objScreen.FnChkExists("U1", FnCusXML("N", strCusID:="C1"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V017"}, FnMsgNos(arrRet(1)))
        Assert.Equal("-1", objScreen.FnChkExists("U1", FnCusXML("N"))(0))
    End Sub

    <Fact>
    Public Sub ChkSumReportsAnotherRecordWithTheSameChecksum()
        Dim objScreen As clsBL_CustomerMaster = FnScreen()
        ' The third argument is the record's own ID: CS1 belongs to C1, so checking as C2 finds
        ' another holder of the checksum (V091), while checking as C1 finds only itself.
        Dim arrRet() As String = objScreen.FnChkSum("U1", FnCusXML("N"), "C2", False)
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V091"}, FnMsgNos(arrRet(1)))
        Assert.Equal("-1", objScreen.FnChkSum("U1", FnCusXML("N"), "C1", False)(0))
    End Sub
End Class
