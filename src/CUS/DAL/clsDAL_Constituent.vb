Namespace CUS.DAL
    ''' <summary>
    ''' Constituent codes (CUS_tConstituent).
    ''' </summary>
    Public Class clsDAL_Constituent : Inherits clsDAL_CusMaster
        Public Sub New()
            ' ConsCode is the key that the checks and select filter on. ConsCode and Descr are the
            ' columns returned.
            MyBase.New("CUS_tConstituent", "ConsCode", "ConsCode, Descr")
        End Sub

        Public Function FuncCUS_sSelConstituent(ByVal strUniqueID As String, ByVal strConsCode As String) As String
            Return FnSelRecord(strConsCode)
        End Function

        Public Function Fn_schkConsCode(ByVal strUniqueID As String, ByVal strConsCode As String) As String()
            ' Gives "0" when the code is already stored, "-1" when it may be inserted.
            Return FnChkFree(strConsCode)
        End Function

        Public Function Fn_schkModConsCode(ByVal strUniqueID As String, ByVal strConsCode As String) As String()
            ' Modify also uses the free check, so an existing code gives "0" here as well.
            Return FnChkFree(strConsCode)
        End Function
    End Class
End Namespace
