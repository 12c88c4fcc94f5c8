Namespace DAL_CustInfo
    ''' <summary>
    ''' The data side of the payroll and HR benefit screens: the customer and asset-type grid
    ''' lookups of the other-bank-account screen.
    ''' </summary>
    Public Class clsDAL_MonBenefit
        Inherits DAL_OthBnkAcct
    End Class

    ''' <summary>
    ''' The data side of the perquisite benefit screens: the customer and asset-type grid lookups
    ''' of the other-bank-account screen.
    ''' </summary>
    Public Class clsDAL_PerBenefit
        Inherits DAL_OthBnkAcct
    End Class
End Namespace
