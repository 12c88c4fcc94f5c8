Namespace DAL_CustInfo
    ''' <summary>
    ''' The IB user password screen's data-access object; the screen only creates it.
    ''' </summary>
    Public Class DAL_IBUserCreationPWD
    End Class
End Namespace
