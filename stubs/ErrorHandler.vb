' Stand-in for the WELNONOFRW framework assembly's error handler, which this repository lacks.
' The screens only create it.
Namespace WELNONOFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
    End Class
End Namespace
