Imports WELNONO.CUS.BL

''' <summary>
''' Tests the customer-director link screen's two record checks, FnRecValdtn and FnRecoValdtn, on
''' the link's branch and customer.
''' </summary>
Public Class BL_CusDirDetTests
    ''' <summary>
    ''' Branch 001 with its customer C1 linked to a director, and its customer C2 not yet linked.
    ''' </summary>
    Private Function FnScreen() As clsBL_CusDirDet
        FnNewDB()
        FnAddRow("SAM_tBrMst", "BrID", "001", "BrName", "Main")
        FnAddRow("CUS_tCusMst", "CusID", "C1", "BrID", "001", "CusName", "Asha")
        FnAddRow("CUS_tCusMst", "CusID", "C2", "BrID", "001", "CusName", "Ravi")
        FnAddRow("SAM_tCustDirectorAcctLink", "BrID", "001", "CusID", "C1")
        Return New clsBL_CusDirDet With {.ScrXmlCaption = MASTER_CAPTIONS}
    End Function

    ''' <summary>
    ''' One link row of branch strBrID and customer strCusID for director D1, sent as a new entry
    ''' (evOprtnTag N) of menu CUS03.
    ''' </summary>
    Private Function FnLinkXML(ByVal strBrID As String, ByVal strCusID As String) As String
        Return <SCREEN>
                   <EVENT><evMnuId>CUS03</evMnuId><evUsrBrwLang>en-US</evUsrBrwLang><evOprtnTag>N</evOprtnTag></EVENT>
                   <SAM_tDirectorDetl><DirectorID>D1</DirectorID></SAM_tDirectorDetl>
                   <SAM_tCustDirectorAcctLink><BrID><%= strBrID %></BrID><CusID><%= strCusID %></CusID></SAM_tCustDirectorAcctLink>
               </SCREEN>.ToString()
    End Function

    <Fact>
    Public Sub RecValdtnRefusesUnknownBranchAndCustomer()
        ' C2 of branch 001 has no saved link, so it passes with no messages; C1's saved link makes
        ' element 0 "1" instead.
        Dim arrRet() As String = FnScreen().FnRecValdtn("U1", FnLinkXML("001", "C2"))
        Assert.Equal("-1", arrRet(0))
        Assert.Empty(FnMsgNos(arrRet(1)))
        Assert.Equal("1", FnScreen().FnRecValdtn("U1", FnLinkXML("001", "C1"))(0))
        ' Branch 009 and customer C9 are both unknown, so both messages come back, V012 before
        ' V002.
        arrRet = FnScreen().FnRecValdtn("U1", FnLinkXML("009", "C9"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V012", "V002"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Customer is not valid.", arrRet(1))
        ' A failed call leaves no status behind for the next call on the same object.
        Dim objScreen As clsBL_CusDirDet = FnScreen()
        ' Running a failing call first and then a good link on the same object must still give
        ' "-1".
        objScreen.FnRecValdtn("U1", FnLinkXML("009", "C9"))
        Assert.Equal("-1", objScreen.FnRecValdtn("U1", FnLinkXML("001", "C2"))(0))
    End Sub

    ' A failure carries the messages of the failed checks, also when FnchkFlds finds a saved link.
    <Fact>
    Public Sub RecoValdtnRefusesUnknownBranchWithItsMessage()
        ' FnRecoValdtn also fails on an unknown branch; for C1 of 001, which has a saved link, it
        ' returns "1" with that link's XML.
        Dim arrRet() As String = FnScreen().FnRecoValdtn("U1", FnLinkXML("009", "C2"))
        Assert.Equal("0", arrRet(0))
        Assert.Contains("Branch is not valid.", arrRet(1))
        arrRet = FnScreen().FnRecoValdtn("U1", FnLinkXML("001", "C1"))
        Assert.Equal("1", arrRet(0))
        Assert.Contains("<CusID>C1</CusID>", arrRet(1))
        Dim objScreen As clsBL_CusDirDet = FnScreen()
        ' Even with a saved link for 009/C1, the unknown branch decides the result: "0" with the
        ' branch message, not "1".
        FnAddRow("SAM_tCustDirectorAcctLink", "BrID", "009", "CusID", "C1")
        arrRet = objScreen.FnRecoValdtn("U1", FnLinkXML("009", "C1"))
        Assert.Equal("0", arrRet(0))
        Assert.Contains("Branch is not valid.", arrRet(1))
        ' The same object then passes a valid unlinked pair without the earlier message; appending
        ' "" keeps DoesNotContain usable when element 1 is Nothing.
        arrRet = objScreen.FnRecoValdtn("U1", FnLinkXML("001", "C2"))
        Assert.Equal("-1", arrRet(0))
        Assert.DoesNotContain("Branch is not valid.", arrRet(1) & "")
    End Sub

    <Fact>
    Public Sub MissingLinkTableThrows()
        ' XML without a SAM_tCustDirectorAcctLink table must make both checks throw rather than
        ' return a status.
        Dim strXML As String = FnMasterXML("SAM_tDirectorDetl", "DirectorID", "D1")
        Assert.ThrowsAny(Of Exception)(Function() FnScreen().FnRecValdtn("U1", strXML))
        Assert.ThrowsAny(Of Exception)(Function() FnScreen().FnRecoValdtn("U1", strXML))
    End Sub
End Class
