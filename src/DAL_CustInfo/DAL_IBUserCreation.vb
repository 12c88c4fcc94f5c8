Namespace DAL_CustInfo
    ''' <summary>
    ''' The IB user creation screen's data-access object; the screen only creates it.
    ''' </summary>
    Public Class DAL_IBUserCreation
    End Class
End Namespace
