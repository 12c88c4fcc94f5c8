Imports WELNONO.CUS.BL

Public Class BL_ImagesTests
    ''' <summary>
    ''' The test follows the same pattern as identities, except that the insert check refuses a
    ''' stored image type with V023 ("Image type already exists.") rather than V008. The modify
    ''' check still needs an existing type and refuses LOGO with V025.
    ''' </summary>
    <Fact>
    Public Sub ExistingImageTypeIsRefusedOnAddAndNeededOnModify()
        FnNewDB()
        FnAddRow("CUS_tImg", "ImgType", "PHOTO", "Descr", "Photograph")
        Dim objScreen As New clsBL_Images With {.ScrXmlCaption = MASTER_CAPTIONS}
        objScreen.FuncInitComp()
        Dim arrRet() As String = objScreen.FnChkInsImgType(FnMasterXML("CUS_tImg", "ImgType", "PHOTO"), "U1")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V023"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Image type already exists.", arrRet(1))
        Assert.Equal("-1", objScreen.FnChkInsImgType(FnMasterXML("CUS_tImg", "ImgType", "SIGN"), "U1")(0))
        Assert.Equal("-1", objScreen.FnChkModImgType(FnMasterXML("CUS_tImg", "ImgType", "PHOTO"), "U1")(0))
        arrRet = objScreen.FnChkModImgType(FnMasterXML("CUS_tImg", "ImgType", "LOGO"), "U1")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        ' This FuncSelectDetails takes only the user and the image type, and returns the one
        ' stored row.
        Assert.Equal("<NewDataSet><CUS_tImg><ImgType>PHOTO</ImgType><Descr>Photograph</Descr></CUS_tImg></NewDataSet>",
                     FnFlat(objScreen.FuncSelectDetails("U1", "PHOTO")))
    End Sub
End Class
