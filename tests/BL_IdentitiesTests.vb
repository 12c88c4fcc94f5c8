Imports WELNONO.CUS.BL

Public Class BL_IdentitiesTests
    ''' <summary>
    ''' The insert check refuses a stored short description with V008 and passes a new one. The
    ''' modify check works the other way: it passes PAN, which is stored, and refuses DL with V025
    ''' and the Identity caption. FuncInitComp runs before any check.
    ''' </summary>
    <Fact>
    Public Sub ExistingIdentityIsRefusedOnAddAndNeededOnModify()
        FnNewDB()
        FnAddRow("CUS_tIdentities", "ShrtDescr", "PAN", "Descr", "Permanent account number")
        Dim objScreen As New clsBL_Identities With {.ScrXmlCaption = MASTER_CAPTIONS}
        objScreen.FuncInitComp()
        Dim arrRet() As String = objScreen.FnChkInsShrtDescr(FnMasterXML("CUS_tIdentities", "ShrtDescr", "PAN"), "U1")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V008"}, FnMsgNos(arrRet(1)))
        Assert.Equal("-1", objScreen.FnChkInsShrtDescr(FnMasterXML("CUS_tIdentities", "ShrtDescr", "VOTER"), "U1")(0))
        Assert.Equal("-1", objScreen.FnChkModShrtDescr(FnMasterXML("CUS_tIdentities", "ShrtDescr", "PAN"), "U1")(0))
        arrRet = objScreen.FnChkModShrtDescr(FnMasterXML("CUS_tIdentities", "ShrtDescr", "DL"), "U1")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Identity does not exist", arrRet(1))
        ' FuncSelectDetails returns the stored row as NewDataSet XML. After FnFlat, both ShrtDescr
        ' and Descr must match exactly.
        Assert.Equal("<NewDataSet><CUS_tIdentities><ShrtDescr>PAN</ShrtDescr><Descr>Permanent account number</Descr></CUS_tIdentities></NewDataSet>",
                     FnFlat(objScreen.FuncSelectDetails("U1", "PAN", "")))
    End Sub
End Class
