Namespace CUS.DAL
    ''' <summary>
    ''' Constitution codes (CUS_tConstitution).
    ''' </summary>
    Public Class clsDAL_Constitution : Inherits clsDAL_CusMaster
        ''' <summary>
        ''' The screen's schema and captions, set by the screen before FnConstitutionChk.
        ''' </summary>
        Public Property ScrXmlSchema As String
        Public Property ScrXmlCaption As String

        Public Sub New()
            MyBase.New("CUS_tConstitution", "ConstCode", "ConstCode, ConstType, Descr")
        End Sub

        Public Function FuncCUS_sSelConstitution(ByVal strUniqueID As String, ByVal strConstCode As String) As String
            Return FnSelRecord(strConstCode)
        End Function

        Public Function Fn_schkINSCONSTCODE(ByVal strUniqueID As String, ByVal strConstCode As String) As String()
            Return FnChkFree(strConstCode)
        End Function

        Public Function Fn_schkModCONSTCODE(ByVal strUniqueID As String, ByVal strConstCode As String) As String()
            Return FnChkFree(strConstCode)
        End Function

        ''' <summary>
        ''' "-1" when no customer has the constitution, so it may be deleted; "0" when one has.
        ''' </summary>
        Public Function FnConstitutionChk(ByVal strUniqueID As String, ByVal strConstCode As String) As String
            Return FnStatus(Not FnHasRows("SELECT CusID FROM CUS_tCusMst WHERE ConstCode = @p0", strConstCode))(0)
        End Function
    End Class
End Namespace
