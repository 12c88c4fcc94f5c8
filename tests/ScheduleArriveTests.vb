''' <summary>
''' Checks that FnFieldValidation rejects a start date after the end date with a message built from
''' both captions, and passes ordered dates with or without captions set.
''' </summary>
Public Class ScheduleArriveTests
    <Fact>
    Public Sub StartAfterEndFailsWithV004()
        Dim objScreen As New BL_ScheduleArrive With {.ScrXmlCaption = CAPTIONS}
        Dim arrRet() As String = objScreen.FnFieldValidation(FnCusXML("N"), #12/10/2026#, #12/1/2026#, 0, 0)
        Assert.Equal("0", arrRet(0))
        Assert.Contains("End date must not be less than Start date.", arrRet(1))
        Assert.Equal("-1", objScreen.FnFieldValidation(FnCusXML("N"), #12/1/2026#, #12/10/2026#, 5, 10)(0))
        Assert.Equal("-1", New BL_ScheduleArrive().FnFieldValidation(FnCusXML("N"), #12/1/2026#, #12/10/2026#, 5, 10)(0))
    End Sub
End Class
