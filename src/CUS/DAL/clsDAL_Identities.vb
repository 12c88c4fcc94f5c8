Namespace CUS.DAL
    ''' <summary>
    ''' Identity documents, known by their short description (CUS_tIdentities).
    ''' </summary>
    Public Class clsDAL_Identities : Inherits clsDAL_CusMaster
        Public Sub New()
            ' The short description, not a numeric ID, is the key, so two documents cannot share
            ' one ShrtDescr.
            MyBase.New("CUS_tIdentities", "ShrtDescr", "ShrtDescr, Descr")
        End Sub

        Public Function FuncCUS_sSelIdentities(ByVal strUniqueID As String, ByVal strShrtDescr As String) As String
            Return FnSelRecord(strShrtDescr)
        End Function

        Public Function Fn_schkInsShrtDescr(ByVal strUniqueID As String, ByVal strShrtDescr As String) As String()
            ' Gives "0" when ShrtDescr is taken and "-1" when it is free.
            Return FnChkFree(strShrtDescr)
        End Function

        Public Function Fn_schkModShrtDescr(ByVal strUniqueID As String, ByVal strShrtDescr As String) As String()
            ' Modify uses the held check, the reverse of insert: with a record "X" stored, the
            ' insert check gives "0" and this one gives "-1".
            Return FnChkHeld(strShrtDescr)
        End Function
    End Class
End Namespace
