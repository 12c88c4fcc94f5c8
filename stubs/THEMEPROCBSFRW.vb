' Stand-in for the framework assembly THEMEPROCBSFRW, the older name of WELNONOFRW: each type
' here is only the WELNONOFRW type under that name.
Namespace THEMEPROCBSFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage : Inherits WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage : End Class
End Namespace
Namespace THEMEPROCBSFRW.FRW.TTDeveloper
    Public Class StrManip : Inherits WELNONOFRW.FRW.TTDeveloper.StrManip : End Class
End Namespace
Namespace THEMEPROCBSFRW.FRW.TTErrorHandler
    Public Class ErrorHandler : Inherits WELNONOFRW.FRW.TTErrorHandler.ErrorHandler : End Class
End Namespace
