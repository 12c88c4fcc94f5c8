Imports WELNONO.INTACCTS.BL

''' <summary>
''' Checks that the division-calculation key check rejects a from-year that already has a
''' calculation, reporting message V023.
''' </summary>
Public Class ClsBL_DivCalcTests
    <Fact>
    Public Sub AddingAnExistingCalculationFailsWithV023()
        FnNewDB()
        ' The only seeded row is for 2025, so 2025 is a duplicate key and 2026 is not.
        FnAddRow("INT_tDivCalc", "FromYear", "2025", "OptionType", "C")
        Dim objScreen As New ClsBL_DivCalc
        Dim arrRet() As String = objScreen.FnKeyvaldtn("U1", FnDivXML("2025"))
        Assert.Equal("0", arrRet(0))
        Assert.Equal({"V023"}, FnMsgNos(arrRet(1)))
        Assert.Equal("-1", objScreen.FnKeyvaldtn("U1", FnDivXML("2026"))(0))
        ' The same seeded year is expected to pass FnChkExists, so that method does not repeat the
        ' key check's duplicate test.
        Assert.Equal("-1", objScreen.FnChkExists("U1", FnDivXML("2025"))(0))
    End Sub

    Private Function FnDivXML(ByVal strFromYear As String) As String
        ' The element is spelled Fromyear while the seeded column is FromYear, and the expected
        ' V023 depends on the screen matching the two.
        Return <SCREEN><EVENT><evMnuId>DIV01</evMnuId><evUsrId>U1</evUsrId><evOprtnTag>N</evOprtnTag><evUsrBrwLang>en-US</evUsrBrwLang></EVENT>
                   <INT_tDivCalc><Fromyear><%= strFromYear %></Fromyear><OptionType>C</OptionType></INT_tDivCalc></SCREEN>.ToString()
    End Function
End Class
