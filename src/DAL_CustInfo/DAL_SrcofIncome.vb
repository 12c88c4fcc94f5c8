Namespace DAL_CustInfo
    ''' <summary>
    ''' The source-of-income screen's lookups.
    ''' </summary>
    Public Class DAL_SrcofIncome
        ''' <summary>
        ''' "-1" when the customer exists, "0" when not.
        ''' </summary>
        Public Function FnCusIdchk(ByVal strUniqueID As String, ByVal strCusID As String) As String
            Return New CUS.DAL.clsDAL_CusComFunctions().FuncIsValidCusID(strUniqueID, strCusID)(0)
        End Function

        ''' <summary>
        ''' "1" and the XML of the customer's saved source-of-income record of this branch when
        ''' there is one, "-1" when there is none yet.
        ''' </summary>
        Public Function FnchkFlds(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCusID As String) As String()
            Return FnSavedRows("SELECT BrID, CusID FROM CUS_tSrcofIncome WHERE BrID = @p0 AND CusID = @p1", strBrID, strCusID)
        End Function
    End Class
End Namespace
