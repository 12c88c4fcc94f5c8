Namespace Loans_DAL
    ''' <summary>
    ''' The vehicle insurance screen's data object; the screen only creates it.
    ''' </summary>
    Public Class DAL_FAMVechinsur
    End Class
End Namespace
