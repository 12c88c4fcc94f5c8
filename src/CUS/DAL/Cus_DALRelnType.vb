Namespace CUS.DAL
    ''' <summary>
    ''' Relationship types (CUS_tRelnType).
    ''' </summary>
    Public Class Cus_DALRelnType : Inherits clsDAL_CusMaster
        Public Sub New()
            ' RelnType is the key that every check and select filters on. RelnType and Descr are
            ' the columns the select returns.
            MyBase.New("CUS_tRelnType", "RelnType", "RelnType, Descr")
        End Sub

        Public Function FuncCUS_sSelRelnType(ByVal strUniqueID As String, ByVal strRelnType As String) As String
            ' The record comes back as XML under an element named CUS_tRelnType, or as an empty
            ' data set when no row matches.
            Return FnSelRecord(strRelnType)
        End Function

        Public Function Fn_schkInsRelnType(ByVal strUniqueID As String, ByVal strRelnType As String) As String()
            Return FnChkFree(strRelnType)
        End Function

        ''' <summary>
        ''' Modify uses the same free check as insert, so it gives "-1" only when no record holds
        ''' the value.
        ''' </summary>
        Public Function Fn_schkModRelnType(ByVal strUniqueID As String, ByVal strRelnType As String) As String()
            Return FnChkFree(strRelnType)
        End Function
    End Class
End Namespace
