Imports WELNONO.CUS.BL

''' <summary>
''' Walks the constituent master's checks over a database with the single constituent K1.
''' </summary>
Public Class BL_ConstituentTests
    <Fact>
    Public Sub ExistingConstituentIsRefused()
        FnNewDB()
        FnAddRow("CUS_tConstituent", "ConsCode", "K1", "Descr", "Member")
        Dim objScreen As New clsBl_Constituent With {.ScrXmlCaption = MASTER_CAPTIONS}
        ' FuncInitComp is called before any check, as in the constitution tests.
        objScreen.FuncInitComp()
        ' Adding the existing code K1 must fail with V023 and its "already exists" text, while K2
        ' passes.
        Dim arrRet() As String = objScreen.FnChkConsCode("U1", FnMasterXML("CUS_tConstituent", "ConsCode", "K1"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V023"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Constituent already exists.", arrRet(1))
        Assert.Equal("-1", objScreen.FnChkConsCode("U1", FnMasterXML("CUS_tConstituent", "ConsCode", "K2"))(0))
        ' For modification the expected outcomes differ: K1 yields message V017, and K2 returns
        ' "-1".
        Assert.Equal({"V017"}, FnMsgNos(objScreen.FnChkModConsCode("U1", FnMasterXML("CUS_tConstituent", "ConsCode", "K1"))(1)))
        Assert.Equal("-1", objScreen.FnChkModConsCode("U1", FnMasterXML("CUS_tConstituent", "ConsCode", "K2"))(0))
        ' The saved row comes back as dataset XML, compared whole after FnFlat.
        Assert.Equal("<NewDataSet><CUS_tConstituent><ConsCode>K1</ConsCode><Descr>Member</Descr></CUS_tConstituent></NewDataSet>",
                     FnFlat(objScreen.FuncSelectDetails("U1", "K1")))
    End Sub
End Class
