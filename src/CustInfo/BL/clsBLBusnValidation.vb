Namespace CustInfo.BL
    ''' <summary>
    ''' The lookups that the screens' key-field checks share. Each returns "" when the key is not
    ''' found.
    ''' </summary>
    Public Class clsBLBusnValidation
        ''' <summary>
        ''' The name of the branch.
        ''' </summary>
        Public Function Fn_sSelBrName(ByVal strUniqueID As String, ByVal strBrID As String) As String
            Return FnSelValue("SELECT BrName FROM SAM_tBrMst WHERE BrID = @p0", strBrID)
        End Function

        ''' <summary>
        ''' The name of the product.
        ''' </summary>
        Public Function Fn_sSelProductName(ByVal strUniqueID As String, ByVal strPrdID As String) As String
            Return FnSelValue("SELECT PrdName FROM SAM_tPrdMst WHERE PrdID = @p0", strPrdID)
        End Function

        ''' <summary>
        ''' The account number when the account exists under this branch and product.
        ''' </summary>
        Public Function Fn_SAM_sSelChkACNo(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return FnSelValue("SELECT AcctID FROM SAM_tAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID)
        End Function
    End Class
End Namespace
