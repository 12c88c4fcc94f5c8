Imports WELNONO.BLCommon

Public Class BL_LinkletterTests
    ''' <summary>
    ''' Seeds the customer and one stored LOAN image of type SIGN for C1 at img/C1.png. The captions
    ''' supply the "Branch" and "Customer" words of the V025 messages.
    ''' </summary>
    Private Function FnScreen() As BL_Linkletter
        FnSeedCustomer()
        FnAddRow("CUS_tLinkletter", "CusID", "C1", "Purpose", "LOAN", "ImgType", "SIGN", "ImgPath", "img/C1.png")
        Return New BL_Linkletter With {.ScrXmlCaption = "<CAPTIONS><Lon_tinstent><BrId>Branch</BrId><Acctid>Customer</Acctid></Lon_tinstent>" &
            "<CUS_tLinkletter><ImgType>Image type</ImgType></CUS_tLinkletter></CAPTIONS>"}
    End Function

    ''' <summary>
    ''' Operator branch 001 goes in TBLCONTROL, the branch and customer go in Lon_tinstent under
    ''' BrId and Acctid, and CUS_tLinkletter carries purpose LOAN, the given image type and an empty
    ''' path.
    ''' </summary>
    Private Function FnXML(ByVal strBrID As String, ByVal strCusID As String, ByVal strImgType As String) As String
        Return FnScreenXML("<TBLCONTROL><OprBrID>001</OprBrID></TBLCONTROL><Lon_tinstent><BrId>" & strBrID & "</BrId><Acctid>" & strCusID & "</Acctid></Lon_tinstent>" &
            "<CUS_tLinkletter><Purpose>LOAN</Purpose><ImgType>" & strImgType & "</ImgType><ImgPath></ImgPath></CUS_tLinkletter>")
    End Function

    <Fact>
    Public Sub KnownBranchAndCustomerPass()
        Dim arrRet() As String = FnScreen().FnKeyvaldtn("U1", FnXML("001", "C1", "SIGN"))
        Assert.Equal("-1", arrRet(0))
        Assert.Empty(FnMsgNos(arrRet(1)))
    End Sub

    ''' <summary>
    ''' Branch 009 and customer C9 both fail in a single call, so the check does not stop at the
    ''' first failure and returns one V025 for each caption.
    ''' </summary>
    <Fact>
    Public Sub UnknownBranchAndCustomerFailWithV025Each()
        Dim arrRet() As String = FnScreen().FnKeyvaldtn("U1", FnXML("009", "C9", "SIGN"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025", "V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Branch does not exist", arrRet(1))
        Assert.Contains("Customer does not exist", arrRet(1))
    End Sub

    ''' <summary>
    ''' A failed call leaves nothing on the object that would make the next good call fail.
    ''' </summary>
    <Fact>
    Public Sub KnownBranchAndCustomerPassAfterAFailedCall()
        Dim objScreen As BL_Linkletter = FnScreen()
        Assert.Equal("0", objScreen.FnKeyvaldtn("U1", FnXML("009", "C9", "SIGN"))(0))
        Assert.Equal("-1", objScreen.FnKeyvaldtn("U1", FnXML("001", "C1", "SIGN"))(0))
    End Sub

    ''' <summary>
    ''' A pass here means an image is already stored. Status "-1" comes back with the stored path
    ''' and a V025 message reading "Image type already exists.", so a caller must read element 1
    ''' even when the check passes.
    ''' </summary>
    <Fact>
    Public Sub StoredImageReturnsItsPathWithV025()
        Dim arrRet() As String = FnScreen().FnImgExists("U1", FnXML("001", "C1", "SIGN"))
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("<ImgPath>img/C1.png</ImgPath>", arrRet(1))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Image type already exists.", arrRet(1))
    End Sub

    ''' <summary>
    ''' PHOTO matches no stored image for C1 and LOAN, so the status is "0" and no message numbers
    ''' are returned.
    ''' </summary>
    <Fact>
    Public Sub NoStoredImageFails()
        Dim arrRet() As String = FnScreen().FnImgExists("U1", FnXML("001", "C1", "PHOTO"))
        Assert.Equal("0", arrRet(0))
        Assert.Empty(FnMsgNos(arrRet(1)))
    End Sub
End Class
