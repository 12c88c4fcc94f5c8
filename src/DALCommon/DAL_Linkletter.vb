Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

Namespace DALCommon
    ''' <summary>
    ''' The link letter screen's lookups. Element 0 of each result is "-1" when the check passed
    ''' and "0" when it failed.
    ''' </summary>
    Public Class DAL_Linkletter
        Public Function FunCusIDChk(ByVal strUniqueID As String, ByVal strCusID As String) As String()
            Return New CUS.DAL.clsDAL_CusComFunctions().FuncIsValidCusID(strUniqueID, strCusID)
        End Function

        ''' <summary>
        ''' "-1" when the customer has a stored letter image of this purpose and type, with element 1
        ''' the XML of its row (ImgPath); "0" when there is none.
        ''' </summary>
        Public Function FunImgExist(ByVal strUniqueID As String, ByVal strCusID As String, ByVal strPurpose As String, ByVal strImgType As String) As String()
            Dim dsImg As DataSet = New DataAccess().FnGetDataSet("SELECT ImgPath FROM CUS_tLinkletter WHERE CusID = @p0 AND Purpose = @p1 AND ImgType = @p2", strCusID, strPurpose, strImgType)
            If dsImg.Tables(0).Rows.Count = 0 Then Return FnStatus(False)
            Return FnStatus(True, New StrManip().FnDSToXML(dsImg))
        End Function
    End Class
End Namespace
