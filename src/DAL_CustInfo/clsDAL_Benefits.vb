Namespace DAL_CustInfo
    ''' <summary>
    ''' The data side of the payroll and HR benefit screens; the screens only create it.
    ''' </summary>
    Public Class clsDAL_MonBenefit
    End Class

    ''' <summary>
    ''' The data side of the perquisite benefit screens; the screens only create it.
    ''' </summary>
    Public Class clsDAL_PerBenefit
    End Class
End Namespace
