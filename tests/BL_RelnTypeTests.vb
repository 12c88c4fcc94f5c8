Imports WELNONO.CUS.BL

Public Class BL_RelnTypeTests
    ''' <summary>
    ''' The insert check refuses stored SPO with V023 and the text "Relationship already exists.".
    ''' The modify check gives V017 for SPO and passes SON, which is not stored, the same pattern as
    ''' preferred investments.
    ''' </summary>
    <Fact>
    Public Sub ExistingRelationshipTypeIsRefused()
        FnNewDB()
        FnAddRow("CUS_tRelnType", "RelnType", "SPO", "Descr", "Spouse")
        Dim objScreen As New clsBLRelnType With {.ScrXmlCaption = MASTER_CAPTIONS}
        objScreen.FuncInitComp()
        Dim arrRet() As String = objScreen.FnChkInsRelnType(FnMasterXML("CUS_tRelnType", "RelnType", "SPO"), "U1")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V023"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Relationship already exists.", arrRet(1))
        Assert.Equal("-1", objScreen.FnChkInsRelnType(FnMasterXML("CUS_tRelnType", "RelnType", "SON"), "U1")(0))
        Assert.Equal({"V017"}, FnMsgNos(objScreen.FnChkModRelnType(FnMasterXML("CUS_tRelnType", "RelnType", "SPO"), "U1")(1)))
        Assert.Equal("-1", objScreen.FnChkModRelnType(FnMasterXML("CUS_tRelnType", "RelnType", "SON"), "U1")(0))
        ' The stored relationship row comes back as NewDataSet XML, with both columns compared
        ' after FnFlat.
        Assert.Equal("<NewDataSet><CUS_tRelnType><RelnType>SPO</RelnType><Descr>Spouse</Descr></CUS_tRelnType></NewDataSet>",
                     FnFlat(objScreen.FuncSelectDetails("U1", "SPO")))
    End Sub
End Class
