Namespace DAL_CustInfo
    ''' <summary>
    ''' The other-bank-account screen's lookups.
    ''' </summary>
    Public Class DAL_OthBnkAcct
        ''' <summary>
        ''' "-1" when the customer exists, "0" when not.
        ''' </summary>
        Public Function FnCusIdchk(ByVal strUniqueID As String, ByVal strCusID As String) As String
            Return New CUS.DAL.clsDAL_CusComFunctions().FuncIsValidCusID(strUniqueID, strCusID)(0)
        End Function

        ''' <summary>
        ''' "1" and the XML of the customer's saved other-bank-account record of this branch when
        ''' there is one, "-1" when there is none yet.
        ''' </summary>
        Public Function FnchkFlds(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCusID As String) As String()
            Return FnSavedRows("SELECT BrID, CusID FROM CUS_tOthBnkAcct WHERE BrID = @p0 AND CusID = @p1", strBrID, strCusID)
        End Function

        ''' <summary>
        ''' Checks each grid row's AssetType: V002 when it is not an asset type of CUS_tAssetTypes,
        ''' V023 when an earlier row already has it. "1" and XML rows of ERRORNO, CTRL and VALUE for
        ''' the rows that fail, "-1" when none does.
        ''' </summary>
        Public Function FnChkAsset(ByVal strUniqueID As String, ByVal strGridXML As String) As String()
            Return FnChkGridRows(strGridXML, "AssetType", "SELECT AssetType FROM CUS_tAssetTypes WHERE AssetType = @p0")
        End Function
    End Class
End Namespace
