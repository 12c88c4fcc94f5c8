Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTFunctions
Imports TTDataAccess.FRW
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBS.THEMEPROCBSGEN
''' <summary>
''' Declared in the root namespace WELNONO, not in WELNONO.BL_CustInfo like the other screen classes.
''' </summary>
Public Class BL_DSAgentCreation
End Class
