Imports WELNONO.BL_CustInfo

''' <summary>
''' The screens whose status comes from their own fields: a fresh screen reports no error.
''' </summary>
Public Class StatusOnlyScreenTests
    <Fact>
    Public Sub BL_BRSBRIDFETCH_CCCFreshScreenReportsNoError()
        ' The second argument is plain text, not screen XML, and a fresh instance still returns
        ' "-1".
        Assert.Equal("-1", New BL_BRSBRIDFETCH_CCC().FnRecValdtn("U1", "C1")(0))
    End Sub

    <Fact>
    Public Sub BL_Cersai_BulkFreshScreenReportsNoError()
        Assert.Equal("-1", New BL_Cersai_Bulk().FnRecValdtn("U1", "C1")(0))
    End Sub

    <Fact>
    Public Sub BL_Cersai_RptFreshScreenReportsNoError()
        Assert.Equal("-1", New BL_Cersai_Rpt().FnRecValdtn("U1", "C1")(0))
    End Sub

    ''' <summary>
    ''' Each test creates its own instance, so no status set by another screen object can reach it.
    ''' </summary>
    <Fact>
    Public Sub BL_NotificationFreshScreenReportsNoError()
        Assert.Equal("-1", New BL_Notification().FnRecValdtn("U1", "C1")(0))
    End Sub

    <Fact>
    Public Sub BL_ECSAvdFreshScreenReportsNoError()
        Assert.Equal("-1", New BL_ECSAvd().FnRecValdtn("U1", "C1")(0))
    End Sub

    <Fact>
    Public Sub BL_Nach_umnrnoFreshScreenReportsNoError()
        Assert.Equal("-1", New BL_Nach_umnrno().FnRecValdtn("U1", "C1")(0))
    End Sub

    <Fact>
    Public Sub BL_CollectionFreshScreenReportsNoError()
        Assert.Equal("-1", New BL_Collection().FnRecValdtn("U1", "C1")(0))
    End Sub

    <Fact>
    Public Sub BL_RefinanceAcCrtnParsedMessagePasses()
        ' These refinance screens take a full screen message from FnScreenXML instead, with branch
        ' 001 and account L1 in TBLCONTROL, and are expected to pass once it parses.
        Assert.Equal("-1", New BL_RefinanceAcCrtn().FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><BrID>001</BrID><AcctID>L1</AcctID></TBLCONTROL>"))(0))
    End Sub

    <Fact>
    Public Sub BL_RefinanceClosureParsedMessagePasses()
        Assert.Equal("-1", New BL_RefinanceClosure().FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><BrID>001</BrID><AcctID>L1</AcctID></TBLCONTROL>"))(0))
    End Sub

    <Fact>
    Public Sub BL_RefinanceMstParsedMessagePasses()
        Assert.Equal("-1", New BL_RefinanceMst().FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><BrID>001</BrID><AcctID>L1</AcctID></TBLCONTROL>"))(0))
    End Sub

    <Fact>
    Public Sub BL_RefinanceMst_ClaimExcessParsedMessagePasses()
        Assert.Equal("-1", New BL_RefinanceMst_ClaimExcess().FnRecValdtn("U1", FnScreenXML("<TBLCONTROL><BrID>001</BrID><AcctID>L1</AcctID></TBLCONTROL>"))(0))
    End Sub

    ''' <summary>
    ''' An unclosed SCREEN element is not well-formed XML, and each refinance screen lets the parse
    ''' error escape instead of returning "0".
    ''' </summary>
    <Fact>
    Public Sub RefinanceScreensThrowOnAMalformedMessage()
        Assert.ThrowsAny(Of Exception)(Function() New BL_RefinanceMst().FnRecValdtn("U1", "<SCREEN>"))
        Assert.ThrowsAny(Of Exception)(Function() New BL_RefinanceMst_ClaimExcess().FnRecValdtn("U1", "<SCREEN>"))
        Assert.ThrowsAny(Of Exception)(Function() New BL_RefinanceAcCrtn().FnRecValdtn("U1", "<SCREEN>"))
        ' ThrowsAny accepts any exception type, so these checks hold whichever parser error is
        ' raised.
        Assert.ThrowsAny(Of Exception)(Function() New BL_RefinanceClosure().FnRecValdtn("U1", "<SCREEN>"))
    End Sub
End Class
