Imports WELNONO.BL_CustInfo

''' <summary>
''' The customer master's checks as the screens that repeat them answer them, shared by their
''' tests.
''' </summary>
Friend Module CustomerCloneChecks
    ''' <summary>
    ''' The customer XML of FnCusXML with one element's value changed.
    ''' </summary>
    Friend Function FnCusXMLSet(ByVal strMode As String, ByVal strElement As String, ByVal strValue As String) As String
        Dim xmlScreen As XElement = XElement.Parse(FnCusXML(strMode))
        xmlScreen.Descendants(strElement).First().Value = strValue
        Return xmlScreen.ToString()
    End Function

    ''' <summary>
    ''' Runs a screen's three public methods on a fresh database: a good new customer passes; a
    ''' bad product stays failed past the good ID proof after it; an unknown constitution,
    ''' constituent or introducer is looked up and reported once, and a customer 18 years
    ''' old by year number but still 17 fails the age check; FnChkExists fails an existing
    ''' customer and FnChkSum a checksum that another customer has, and both pass otherwise.
    ''' </summary>
    Friend Sub FnAssertCustomerChecks(ByVal objScreen As Object)
        FnSeedCustomer()
        objScreen.ScrXmlCaption = CAPTIONS
        Dim arrRet() As String = objScreen.FnKeyvaldtn("U1", FnCusXML("NC"))
        Assert.Equal("-1", arrRet(0))
        Assert.Empty(FnMsgNos(arrRet(1)))
        arrRet = objScreen.FnKeyvaldtn("U1", FnCusXMLSet("NC", "PrdID", "P9"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002"}, FnMsgNos(arrRet(1)))
        For Each arrCase() As String In {({"ConstCode", "99", "V002"}), ({"Constituent", "K9", "V002"}), ({"IntroducerID", "C9", "V002 V048"}), ({"DOB", "2008-12-20", "V261"})}
            arrRet = objScreen.FnKeyvaldtn("U1", FnCusXMLSet("NC", arrCase(0), arrCase(1)))
            Assert.Equal("0", arrRet(0))
            Assert.Equal(arrCase(2).Split(" "c), FnMsgNos(arrRet(1)))
        Next

        arrRet = objScreen.FnChkExists("U1", FnCusXML("N", strCusID:="C1"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V017"}, FnMsgNos(arrRet(1)))
        arrRet = objScreen.FnChkExists("U1", FnCusXML("N"))
        Assert.Equal("-1", arrRet(0))

        arrRet = objScreen.FnChkSum("U1", FnCusXML("N"), "C2", False)
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V091"}, FnMsgNos(arrRet(1)))
        arrRet = objScreen.FnChkSum("U1", FnCusXML("N"), "C1", False)
        Assert.Equal("-1", arrRet(0))
    End Sub
End Module

''' <summary>
''' Each screen that repeats the customer master's checks.
''' </summary>
Public Class CustomerCloneTests
    <Fact>
    Public Sub BL_CDSCReconCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New BL_CDSCRecon)
    End Sub

    <Fact>
    Public Sub BL_CustomerMob_UptCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New BL_CustomerMob_Upt)
    End Sub

    <Fact>
    Public Sub BillupdationCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_Billupdation)
    End Sub

    <Fact>
    Public Sub BrMasterCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_BrMaster)
    End Sub

    <Fact>
    Public Sub DeputationDetlCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_DeputationDetl)
    End Sub

    <Fact>
    Public Sub FASExecutionCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_FASExecution)
    End Sub

    <Fact>
    Public Sub HouseLoanCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_HouseLoan)
    End Sub

    <Fact>
    Public Sub LoanMasterCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_LoanMaster)
    End Sub

    <Fact>
    Public Sub LoanRecoveryCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_LoanRecovery)
    End Sub

    <Fact>
    Public Sub MastercreationforvendorsCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New ClsBL_Mastercreationforvendors)
    End Sub

    <Fact>
    Public Sub PayMstCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_PayMst)
    End Sub

    <Fact>
    Public Sub PayProcessCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_PayProcess)
    End Sub

    <Fact>
    Public Sub SuplBillupdationCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_SuplBillupdation)
    End Sub

    <Fact>
    Public Sub SupplementaryCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_Supplementary)
    End Sub

    <Fact>
    Public Sub SurrenderLevCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_SurrenderLev)
    End Sub

    <Fact>
    Public Sub TransferDetlCustomerChecksPassAndFail()
        FnAssertCustomerChecks(New clsBL_TransferDetl)
    End Sub
End Class
