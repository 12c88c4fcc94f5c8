''' <summary>
''' The customer master's checks as the screens that repeat them (issue 3) answer them, shared by
''' their tests.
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
    ''' Runs a screen's three public methods on a fresh database: a good new customer passes and a
    ''' bad product stays failed past the good ID proof after it; FnChkExists fails an existing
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
        Assert.Equal("V002", FnMsgNos(arrRet(1))(0))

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
