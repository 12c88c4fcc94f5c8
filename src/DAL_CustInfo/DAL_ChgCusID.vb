Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

Namespace DAL_CustInfo
    ''' <summary>
    ''' Lookups of the change-customer-ID screen. Element 0 is "-1" when the branch has the
    ''' customer, "0" when it has not; element 1 is the XML of the customer's details.
    ''' </summary>
    Public Class DAL_ChgCusID
        Public Function FnGetDetByCusID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCusID As String) As String()
            Return FnGetDet(New DataAccess().FnGetDataSet("SELECT CusID, BrID, MemId FROM CUS_tCusMst WHERE BrID = @p0 AND CusID = @p1", strBrID, strCusID))
        End Function

        Public Function FnGetDetByMemID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strMemID As String) As String()
            Return FnGetDet(New DataAccess().FnGetDataSet("SELECT CusID, BrID, MemId FROM CUS_tCusMst WHERE BrID = @p0 AND MemId = @p1", strBrID, strMemID))
        End Function

        Private Function FnGetDet(ByVal dsCus As DataSet) As String()
            If dsCus.Tables(0).Rows.Count = 0 Then Return FnStatus(False)
            Return FnStatus(True, New StrManip().FnDSToXML(dsCus))
        End Function
    End Class
End Namespace
