Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

''' <summary>
''' What the DAL classes share: lookups, and the status arrays that the screens read.
''' </summary>
Friend Module modDALCommon
    Friend Function FnHasRows(ByVal strSQL As String, ByVal ParamArray arrValues() As Object) As Boolean
        Return New DataAccess().FnGetDataSet(strSQL, arrValues).Tables(0).Rows.Count > 0
    End Function

    ''' <summary>
    ''' The first column of the query's first row, "" when there is none.
    ''' </summary>
    Friend Function FnSelValue(ByVal strSQL As String, ByVal ParamArray arrValues() As Object) As String
        Dim dtValue As DataTable = New DataAccess().FnGetDataSet(strSQL, arrValues).Tables(0)
        If dtValue.Rows.Count = 0 OrElse IsDBNull(dtValue.Rows(0)(0)) Then Return ""
        Return CStr(dtValue.Rows(0)(0))
    End Function

    ''' <summary>
    ''' {"-1", detail} when the check passed, {"0", detail} when it failed.
    ''' </summary>
    Friend Function FnStatus(ByVal blnPassed As Boolean, Optional ByVal strDetail As String = "") As String()
        Return New String() {If(blnPassed, "-1", "0"), strDetail, ""}
    End Function

    ''' <summary>
    ''' "1" and the XML of the rows that the query finds (a record already saved), "-1"
    ''' when it finds none.
    ''' </summary>
    Friend Function FnSavedRows(ByVal strSQL As String, ByVal ParamArray arrValues() As Object) As String()
        Dim dsSaved As DataSet = New DataAccess().FnGetDataSet(strSQL, arrValues)
        If dsSaved.Tables(0).Rows.Count = 0 Then Return FnStatus(True)
        Return New String() {"1", New StrManip().FnDSToXML(dsSaved), ""}
    End Function
End Module
