Namespace DAL_CustInfo
    ''' <summary>
    ''' The data object of the ECS screen and the status-only screens like it; they only create it.
    ''' </summary>
    Public Class DAL_ECSAvd
    End Class
End Namespace
