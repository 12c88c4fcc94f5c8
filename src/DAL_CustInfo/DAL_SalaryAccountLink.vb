Namespace DAL_CustInfo
    ''' <summary>
    ''' The salary account link screen's lookup.
    ''' </summary>
    Public Class DAL_SalaryAccountLink
        ''' <summary>
        ''' "-1" when the employee's payout product is a product of SAM_tPrdMst, "0" when it is not
        ''' or the employee does not exist.
        ''' </summary>
        Public Function FnPayoutPrdIDchk(ByVal strUniqueID As String, ByVal strEmpID As String) As String
            Return If(FnHasRows("SELECT e.EmpId FROM PAY_tEmpMst e JOIN SAM_tPrdMst p ON p.PrdID = e.PayoutPrdID WHERE e.EmpId = @p0", strEmpID), "-1", "0")
        End Function
    End Class
End Namespace
