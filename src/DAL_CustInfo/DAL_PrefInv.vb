Namespace DAL_CustInfo
    ''' <summary>
    ''' The preferred-investment screen's lookups.
    ''' </summary>
    Public Class DAL_PrefInv
        ''' <summary>
        ''' "-1" when the customer exists, "0" when not.
        ''' </summary>
        Public Function FnCusIdchk(ByVal strUniqueID As String, ByVal strCusID As String) As String
            Return New CUS.DAL.clsDAL_CusComFunctions().FuncIsValidCusID(strUniqueID, strCusID)(0)
        End Function

        ''' <summary>
        ''' "1" and the XML of the customer's saved preferred-investment record of this branch when
        ''' there is one, "-1" when there is none yet.
        ''' </summary>
        Public Function FnchkFlds(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCusID As String) As String()
            Return FnSavedRows("SELECT BrID, CusID FROM CUS_tMemPrefInvestments WHERE BrID = @p0 AND CusID = @p1", strBrID, strCusID)
        End Function

        ''' <summary>
        ''' Checks each grid row's InvShrtDescr: V002 when it is not a preferred investment of
        ''' CUS_tPrefInvestments, V023 when an earlier row already has it. "1" and XML rows of
        ''' ERRORNO, CTRL and VALUE for the rows that fail, "-1" when none does.
        ''' </summary>
        Public Function FnChkPrefInv(ByVal strUniqueID As String, ByVal strGridXML As String) As String()
            Return FnChkGridRows(strGridXML, "InvShrtDescr", "SELECT InvShrtDescr FROM CUS_tPrefInvestments WHERE InvShrtDescr = @p0")
        End Function
    End Class
End Namespace
