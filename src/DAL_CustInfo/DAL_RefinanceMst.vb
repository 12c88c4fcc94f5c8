Namespace DAL_CustInfo
    ''' <summary>
    ''' The refinance master, closure and claim-excess screens' data object; they only create it.
    ''' </summary>
    Public Class DAL_RefinanceMst
    End Class
End Namespace
