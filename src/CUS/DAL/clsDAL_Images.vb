Namespace CUS.DAL
    ''' <summary>
    ''' Image types (CUS_tImg).
    ''' </summary>
    Public Class clsDAL_Images : Inherits clsDAL_CusMaster
        Public Sub New()
            ' ImgType is the key the checks and select filter on. ImgType and Descr are the
            ' columns returned.
            MyBase.New("CUS_tImg", "ImgType", "ImgType, Descr")
        End Sub

        Public Function FuncCUS_sSelImage(ByVal strUniqueID As String, ByVal strImgType As String) As String
            Return FnSelRecord(strImgType)
        End Function

        Public Function Fn_schkInsImgType(ByVal strUniqueID As String, ByVal strImgType As String) As String()
            ' Gives "-1" only when no record has this ImgType yet.
            Return FnChkFree(strImgType)
        End Function

        Public Function Fn_schkModImgType(ByVal strUniqueID As String, ByVal strImgType As String) As String()
            ' Modify requires the ImgType to exist: "-1" when a record holds it, "0" when none
            ' does.
            Return FnChkHeld(strImgType)
        End Function
    End Class
End Namespace
