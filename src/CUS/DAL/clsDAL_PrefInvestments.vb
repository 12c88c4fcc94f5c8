Namespace CUS.DAL
    ''' <summary>
    ''' Preferred investments, known by their short description (CUS_tPrefInvestments).
    ''' </summary>
    Public Class clsDAL_PrefInvestments : Inherits clsDAL_CusMaster
        Public Sub New()
            ' The key column is InvShrtDescr and the description column is InvDescr, unlike the
            ' ShrtDescr and Descr names of other masters.
            MyBase.New("CUS_tPrefInvestments", "InvShrtDescr", "InvShrtDescr, InvDescr")
        End Sub

        Public Function FuncCUS_sSelPrefInvest(ByVal strUniqueID As String, ByVal strShrtDescr As String) As String
            ' Returns the row as XML under CUS_tPrefInvestments, or an empty data set when nothing
            ' matches.
            Return FnSelRecord(strShrtDescr)
        End Function

        Public Function Fn_schkInsIShrtDescr(ByVal strUniqueID As String, ByVal strShrtDescr As String) As String()
            Return FnChkFree(strShrtDescr)
        End Function

        Public Function Fn_schkModIShrtDescr(ByVal strUniqueID As String, ByVal strShrtDescr As String) As String()
            ' Modify uses the free check like insert, so an existing short description gives "0",
            ' not "-1".
            Return FnChkFree(strShrtDescr)
        End Function
    End Class
End Namespace
