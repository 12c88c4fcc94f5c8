Namespace CUS.DAL
    ''' <summary>
    ''' Lookups of customer codes that several screens share. Each returns "-1" in element 0 when
    ''' the code exists and "0" when it does not.
    ''' </summary>
    Public Class clsDAL_CusComFunctions
        Public Function FuncIsValidConstituent(ByVal strUniqueID As String, ByVal strConsCode As String) As String()
            Return FnStatus(FnHasRows("SELECT ConsCode FROM CUS_tConstituent WHERE ConsCode = @p0", strConsCode))
        End Function

        Public Function FuncIsValidConstitution(ByVal strUniqueID As String, ByVal strConstCode As String) As String()
            Return FnStatus(FnHasRows("SELECT ConstCode FROM CUS_tConstitution WHERE ConstCode = @p0", strConstCode))
        End Function

        Public Function FuncIsValidCusID(ByVal strUniqueID As String, ByVal strCusID As String) As String()
            Return FnStatus(FnHasRows("SELECT CusID FROM CUS_tCusMst WHERE CusID = @p0", strCusID))
        End Function
    End Class
End Namespace
