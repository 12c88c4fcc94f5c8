Namespace DAL_CustInfo
    ''' <summary>
    ''' The NACH UMRN screen's data object; the screen only creates it.
    ''' </summary>
    Public Class DAL_Nach_umnrno
    End Class
End Namespace
