Imports WELNONO.BL_CustInfo

''' <summary>
''' Checks the customer-ID change screen's modified-field validation against a database holding one
''' customer, C1 of branch 001, whose member ID is M1.
''' </summary>
Public Class BL_ChgCusIDTests
    Private Function FnValidate(ByVal strCusID As String, ByVal strMemID As String) As String()
        FnNewDB()
        FnAddRow("CUS_tCusMst", "CusID", "C1", "BrID", "001", "MemId", "M1")
        ' These captions supply the texts the expected messages quote: "Customer" for
        ' CusID_CUS_tCusMst and "Member" for MemId, giving "Customer is not valid." or "Member is
        ' not valid.".
        Dim objScreen As New BL_ChgCusID With {.ScrXmlCaption = "<CAPTIONS><CUS_tCusMst><CusID_CUS_tCusMst>Customer</CusID_CUS_tCusMst><MemId>Member</MemId></CUS_tCusMst></CAPTIONS>"}
        Return objScreen.FnModifiedFieldValdtion("U1", FnScreenXML("<CUS_tCusMst><BrId_CUS_tCusMst>001</BrId_CUS_tCusMst><CusID_CUS_tCusMst>" & strCusID &
            "</CusID_CUS_tCusMst><MemId>" & strMemID & "</MemId></CUS_tCusMst>"))
    End Function

    <Fact>
    Public Sub CustomerAndMemberOfTheBranchPass()
        Dim arrRet() As String = FnValidate("C1", "M1")
        Assert.Equal("-1", arrRet(0))
        ' On success element 1 carries the customer's data, checked here only by its CusID.
        Assert.Contains("<CusID>C1</CusID>", arrRet(1))
    End Sub

    <Fact>
    Public Sub UnknownCustomerFailsWithV002()
        Dim arrRet() As String = FnValidate("C9", "M1")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V002"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Customer is not valid.", arrRet(1))
    End Sub

    <Fact>
    Public Sub UnknownMemberFailsWithV002()
        ' No customer row has member M9, so the call fails with the member's caption in its
        ' message.
        Dim arrRet() As String = FnValidate("C1", "M9")
        Assert.Equal("0", arrRet(0))
        Assert.Contains("Member is not valid.", arrRet(1))
    End Sub
End Class
