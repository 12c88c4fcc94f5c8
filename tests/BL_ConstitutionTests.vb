Imports WELNONO.CUS.BL

''' <summary>
''' Tests the constitution master's insert, modify and delete checks on one constitution, code 01 of
''' type Individual.
''' </summary>
Public Class BL_ConstitutionTests
    ''' <summary>
    ''' Each test starts from a fresh database holding only constitution 01, with the master
    ''' captions set and FuncInitComp already called.
    ''' </summary>
    Private Function FnScreen() As clsBL_Constitution
        FnNewDB()
        FnAddRow("CUS_tConstitution", "ConstCode", "01", "ConstType", "Individual", "Descr", "Resident individual")
        Dim objScreen As New clsBL_Constitution With {.ScrXmlCaption = MASTER_CAPTIONS}
        objScreen.FuncInitComp()
        Return objScreen
    End Function

    <Fact>
    Public Sub ExistingConstitutionIsRefused()
        Dim objScreen As clsBL_Constitution = FnScreen()
        ' Inserting the existing code 01 fails with V023 and the "already exists" text; the unused
        ' code 02 passes.
        Dim arrRet() As String = objScreen.FnChkInsConsCode("U1", FnMasterXML("CUS_tConstitution", "ConstCode", "01"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V023"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Constitution already exists.", arrRet(1))
        Assert.Equal("-1", objScreen.FnChkInsConsCode("U1", FnMasterXML("CUS_tConstitution", "ConstCode", "02"))(0))
        ' For modification the expected outcomes are: code 01 yields message V017, and code 02
        ' returns "-1".
        Assert.Equal({"V017"}, FnMsgNos(objScreen.FnChkModConsCode("U1", FnMasterXML("CUS_tConstitution", "ConstCode", "01"))(1)))
        Assert.Equal("-1", objScreen.FnChkModConsCode("U1", FnMasterXML("CUS_tConstitution", "ConstCode", "02"))(0))
        Assert.Equal("<NewDataSet><CUS_tConstitution><ConstCode>01</ConstCode><ConstType>Individual</ConstType><Descr>Resident individual</Descr></CUS_tConstitution></NewDataSet>",
                     FnFlat(objScreen.FuncSelectDetails("U1", "01")))
    End Sub

    <Fact>
    Public Sub ConstitutionOfACustomerIsNotDeleted()
        ' While no customer uses constitution 01, the delete check passes.
        Dim objScreen As clsBL_Constitution = FnScreen()
        Assert.Equal("-1", objScreen.FnChkDelConsCode("U1", FnMasterXML("CUS_tConstitution", "ConstCode", "01"))(0))
        ' This customer row referencing 01 is what turns the same delete call from "-1" into "0"
        ' with V099.
        FnAddRow("CUS_tCusMst", "CusID", "C1", "BrID", "001", "ConstCode", "01")
        Dim arrRet() As String = objScreen.FnChkDelConsCode("U1", FnMasterXML("CUS_tConstitution", "ConstCode", "01"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V099"}, FnMsgNos(arrRet(1)))
    End Sub
End Class
