Namespace CUS.DAL
    ''' <summary>
    ''' Lookups for a director's link to a customer of a branch (SAM_tCustDirectorAcctLink).
    ''' </summary>
    Public Class clsDAL_CusDirDet
        ''' <summary>
        ''' The branch's name, "" when there is no such branch.
        ''' </summary>
        Public Function Fn_sSelBrName(ByVal strUniqueID As String, ByVal strBrID As String) As String
            Return FnSelValue("SELECT BrName FROM SAM_tBrMst WHERE BrID = @p0", strBrID)
        End Function

        ''' <summary>
        ''' The customer's name, "" when there is no such customer.
        ''' </summary>
        Public Function Fn_sSelCustName(ByVal strUniqueID As String, ByVal strCusID As String) As String
            Return FnSelValue("SELECT CusName FROM CUS_tCusMst WHERE CusID = @p0", strCusID)
        End Function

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
            Return New clsDAL_CusComFunctions().FuncIsValidCusID(strUniqueID, strCusID)(0)
        End Function

        ''' <summary>
        ''' "1" and the XML of the branch's customer link to a director when there is one, "-1"
        ''' when there is no link yet.
        ''' </summary>
        Public Function FnchkFlds(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCusID As String) As String()
            Return FnSavedRows("SELECT BrID, CusID FROM SAM_tCustDirectorAcctLink WHERE BrID = @p0 AND CusID = @p1", strBrID, strCusID)
        End Function
    End Class
End Namespace
