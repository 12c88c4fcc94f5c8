Imports WELNONO.CUS.BL

Public Class BL_PrefInvestmentsTests
    ''' <summary>
    ''' The insert check refuses stored FD with V008. The modify check gives V017 for stored FD but
    ''' passes MF, which is not stored, so it works the other way from the identity and vehicle
    ''' screens. No captions are set on this object.
    ''' </summary>
    <Fact>
    Public Sub ExistingInvestmentIsRefused()
        FnNewDB()
        FnAddRow("CUS_tPrefInvestments", "InvShrtDescr", "FD", "InvDescr", "Fixed deposit")
        Dim objScreen As New clsBl_PrefInvestments
        objScreen.FuncInitComp()
        Dim arrRet() As String = objScreen.FnChkInsIShrtDescr(FnMasterXML("CUS_tPrefInvestments", "InvShrtDescr", "FD"), "U1")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V008"}, FnMsgNos(arrRet(1)))
        Assert.Equal("-1", objScreen.FnChkInsIShrtDescr(FnMasterXML("CUS_tPrefInvestments", "InvShrtDescr", "MF"), "U1")(0))
        Assert.Equal({"V017"}, FnMsgNos(objScreen.FnChkModShrtDescr(FnMasterXML("CUS_tPrefInvestments", "InvShrtDescr", "FD"), "U1")(1)))
        Assert.Equal("-1", objScreen.FnChkModShrtDescr(FnMasterXML("CUS_tPrefInvestments", "InvShrtDescr", "MF"), "U1")(0))
        ' FuncSelectDetails takes the user and the short description and returns the single stored
        ' row.
        Assert.Equal("<NewDataSet><CUS_tPrefInvestments><InvShrtDescr>FD</InvShrtDescr><InvDescr>Fixed deposit</InvDescr></CUS_tPrefInvestments></NewDataSet>",
                     FnFlat(objScreen.FuncSelectDetails("U1", "FD")))
    End Sub
End Class
