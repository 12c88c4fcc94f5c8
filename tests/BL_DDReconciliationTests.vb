Imports WELNONO.BL_CustInfo

''' <summary>
''' Tests of BL_DDReconciliation.FnRecValdtn on the branch in TBLCONTROL. Element 0 holds the
''' status, "-1" for a pass and "0" for a failure, and element 1 holds the messages.
''' </summary>
Public Class BL_DDReconciliationTests
    ''' <summary>
    ''' Seeds branches 001 and 002 and then validates strBrID. A caller can pass objScreen to reuse
    ''' one object across calls; the Branch caption is set only on an object built here.
    ''' </summary>
    Private Function FnValidate(ByVal strBrID As String, Optional ByVal objScreen As BL_DDReconciliation = Nothing) As String()
        FnNewDB()
        FnAddRow("SAM_tBrMst", "BrID", "001")
        FnAddRow("SAM_tBrMst", "BrID", "002")
        If objScreen Is Nothing Then objScreen = New BL_DDReconciliation With {.ScrXmlCaption = "<CAPTIONS><TBLCONTROL><BrID>Branch</BrID></TBLCONTROL></CAPTIONS>"}
        Return objScreen.FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><BrID>" & strBrID & "</BrID></TBLCONTROL>"))
    End Function

    <Fact>
    Public Sub OwnBranchPasses()
        Assert.Equal("-1", FnValidate("001")(0))
    End Sub

    ''' <summary>
    ''' Branch 002 is in SAM_tBrMst yet still fails, so the check needs more than the branch master
    ''' row. The message text comes from the Branch caption.
    ''' </summary>
    <Fact>
    Public Sub BranchWithoutAccessFailsWithV025()
        Dim arrRet() As String = FnValidate("002")
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V025"}, FnMsgNos(arrRet(1)))
        Assert.Contains("Branch does not exist", arrRet(1))
    End Sub

    ''' <summary>
    ''' After the failure for 002, the same object must pass 001 with element 1 left Nothing, so the
    ''' failure must leave no message behind on the object.
    ''' </summary>
    <Fact>
    Public Sub OwnBranchPassesAfterAFailedOne()
        Dim objScreen As New BL_DDReconciliation
        Assert.Equal("0", FnValidate("002", objScreen)(0))
        Dim arrRet() As String = FnValidate("001", objScreen)
        Assert.Equal("-1", arrRet(0))
        Assert.Null(arrRet(1))
    End Sub

    ''' <summary>
    ''' A TBLCONTROL row with no BrID element makes the check throw instead of returning a status.
    ''' </summary>
    <Fact>
    Public Sub ControlRowWithoutBrIDThrows()
        Assert.ThrowsAny(Of Exception)(Function() New BL_DDReconciliation().FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><OprBrID>001</OprBrID></TBLCONTROL>")))
    End Sub
End Class
