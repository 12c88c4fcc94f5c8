Imports WELNONO.CUS.BL

Public Class BL_VehicleTests
    <Fact>
    Public Sub ExistingShortDescriptionIsRefusedOnAddAndNeededOnModify()
        FnNewDB()
        FnAddRow("CUS_tVehicleMst", "ShrtDescr", "CAR", "Descr", "Four wheeler")
        Dim objScreen As New clsBl_Vehicle With {.ScrXmlCaption = MASTER_CAPTIONS}
        objScreen.FuncInitComp()
        Dim arrRet() As String = objScreen.FnChkInsShrtDescr(FnMasterXML("CUS_tVehicleMst", "ShrtDescr", "CAR"), "U1")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V008"}, FnMsgNos(arrRet(1)))
        Assert.Equal("-1", objScreen.FnChkInsShrtDescr(FnMasterXML("CUS_tVehicleMst", "ShrtDescr", "BUS"), "U1")(0))
        Assert.Equal("-1", objScreen.FnChkModShrtDescr(FnMasterXML("CUS_tVehicleMst", "ShrtDescr", "CAR"), "U1")(0))
        arrRet = objScreen.FnChkModShrtDescr(FnMasterXML("CUS_tVehicleMst", "ShrtDescr", "TRUCK"), "U1")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Vehicle does not exist", arrRet(1))
        ' FuncSelectDetails returns the stored vehicle row. After FnFlat, ShrtDescr and Descr must
        ' both match.
        Assert.Equal("<NewDataSet><CUS_tVehicleMst><ShrtDescr>CAR</ShrtDescr><Descr>Four wheeler</Descr></CUS_tVehicleMst></NewDataSet>",
                     FnFlat(objScreen.FuncSelectDetails("U1", "CAR")))
    End Sub
End Class
