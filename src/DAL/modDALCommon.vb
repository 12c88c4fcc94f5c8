Imports TTDataAccess.FRW.TTDataAccess

''' <summary>
''' What the DAL classes share: a lookup, and the status array that the screens read.
''' </summary>
Friend Module modDALCommon
    Friend Function FnHasRows(ByVal strSQL As String, ByVal ParamArray arrValues() As Object) As Boolean
        Return New DataAccess().FnGetDataSet(strSQL, arrValues).Tables(0).Rows.Count > 0
    End Function

    ''' <summary>
    ''' {"-1", detail} when the check passed, {"0", detail} when it failed.
    ''' </summary>
    Friend Function FnStatus(ByVal blnPassed As Boolean, Optional ByVal strDetail As String = "") As String()
        Return New String() {If(blnPassed, "-1", "0"), strDetail, ""}
    End Function
End Module
