Namespace DAL_CustInfo
    ''' <summary>
    ''' The refinance account creation screen's data object; the screen only creates it.
    ''' </summary>
    Public Class DAL_RefinanceAcCrtn
    End Class
End Namespace
