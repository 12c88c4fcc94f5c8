Imports WELNONOFRW.FRW.TTDeveloper

Namespace DAL_CustInfo
    ''' <summary>
    ''' What the customer detail screens' DAL classes share.
    ''' </summary>
    Friend Module modCusDetailDAL
        ''' <summary>
        ''' Checks the grid rows on the column strCtrl: V023 for a value that an earlier row already
        ''' has, V002 for one that strSQL (the value as @p0) does not find. Returns "1" and XML rows of
        ''' ERRORNO, CTRL and VALUE for the rows that fail, "-1" when none does.
        ''' </summary>
        Friend Function FnChkGridRows(ByVal strGridXML As String, ByVal strCtrl As String, ByVal strSQL As String) As String()
            Dim xmlErrors As New XElement("ERRORS")
            Dim lstSeen As New List(Of String)
            For Each dtGrid As DataTable In New StrManip().FnXMLToDS(strGridXML).Tables
                For Each drGrid As DataRow In dtGrid.Rows
                    Dim strValue As String = drGrid(strCtrl).ToString()
                    Dim strErrNo As String = If(lstSeen.Contains(strValue), "V023", If(FnHasRows(strSQL, strValue), "", "V002"))
                    If strErrNo <> "" Then xmlErrors.Add(New XElement("ERROR", New XElement("ERRORNO", strErrNo), New XElement("CTRL", strCtrl), New XElement("VALUE", strValue)))
                    lstSeen.Add(strValue)
                Next
            Next
            If xmlErrors.HasElements Then Return New String() {"1", xmlErrors.ToString(), ""}
            Return FnStatus(True)
        End Function
    End Module
End Namespace
