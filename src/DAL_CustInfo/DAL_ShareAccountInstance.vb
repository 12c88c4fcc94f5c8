Namespace DAL_CustInfo
    ''' <summary>
    ''' The share-account screen's lookups.
    ''' </summary>
    Public Class DAL_ShareAccountInstance
        ''' <summary>
        ''' "-1" when the branch exists, "0" when not.
        ''' </summary>
        Public Function FnBrIDchk(ByVal strUniqueID As String, ByVal strBrID As String) As String
            Return FnStatus(FnHasRows("SELECT BrID FROM SAM_tBrMst WHERE BrID = @p0", strBrID))(0)
        End Function

        ''' <summary>
        ''' "-1" when the customer exists, "0" when not.
        ''' </summary>
        Public Function FnCusIdchk(ByVal strUniqueID As String, ByVal strCusID As String) As String
            Return New CUS.DAL.clsDAL_CusComFunctions().FuncIsValidCusID(strUniqueID, strCusID)(0)
        End Function

        ''' <summary>
        ''' "1" and the XML of the customer's saved share account of this branch when there is one,
        ''' "-1" when there is none yet.
        ''' </summary>
        Public Function FnchkFlds(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCusID As String) As String()
            Return FnSavedRows("SELECT BrID, CusID FROM CUS_tShrAcctMst WHERE BrID = @p0 AND CusID = @p1", strBrID, strCusID)
        End Function

        ''' <summary>
        ''' Element 0 is "-1" when the account type is one of CUS_tAcTypes, "0" when not.
        ''' </summary>
        Public Function FnIsValidAcTypes(ByVal strUniqueID As String, ByVal strAcType As String) As String()
            Return FnStatus(FnHasRows("SELECT AcType FROM CUS_tAcTypes WHERE AcType = @p0", strAcType))
        End Function
    End Class
End Namespace
