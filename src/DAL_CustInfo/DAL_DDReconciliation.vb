Namespace DAL_CustInfo
    ''' <summary>
    ''' The DD reconciliation screen's data object; the screen only creates it.
    ''' </summary>
    Public Class DAL_DDReconciliation
    End Class
End Namespace
