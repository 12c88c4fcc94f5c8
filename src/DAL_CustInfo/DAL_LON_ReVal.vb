Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

Namespace DAL_CustInfo
    ''' <summary>
    ''' The loan revaluation screen's lookup.
    ''' </summary>
    Public Class DAL_LON_ReVal
        ''' <summary>
        ''' The securities of the branch's loan account: element 0 is "-1" when it has any, "0"
        ''' when it has none; element 1 is their XML.
        ''' </summary>
        Public Function FnLngetSecValiddata(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strAcctID As String) As String()
            Dim dsSec As DataSet = New DataAccess().FnGetDataSet("SELECT BrID, AcctID, SecID FROM LON_tSecurity WHERE BrID = @p0 AND AcctID = @p1", strBrID, strAcctID)
            If dsSec.Tables(0).Rows.Count = 0 Then Return FnStatus(False)
            Return FnStatus(True, New StrManip().FnDSToXML(dsSec))
        End Function
    End Class
End Namespace
