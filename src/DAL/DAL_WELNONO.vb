Namespace DAL_WELNONO
    ''' <summary>
    ''' The product's common data-access object; the screens only create it.
    ''' </summary>
    Public Class clsWELNONO
    End Class
End Namespace

Namespace DAL_THEMEPROCBS
    ''' <summary>
    ''' clsWELNONO under the product's older name.
    ''' </summary>
    Public Class clsTHEMEPROCBS : Inherits DAL_WELNONO.clsWELNONO : End Class
End Namespace
