''' <summary>
''' Checks common to all modules.
''' </summary>
Public Class DAL_SAMCommon
    ''' <summary>
    ''' True when the branch exists and the operating branch may act on it from this menu: it is
    ''' the operating branch itself, or SAM_tBrAccess grants it for the menu.
    ''' </summary>
    Public Function FnIsValidBrId(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strOprBrID As String, ByVal strMnuID As String) As Boolean
        Return FnHasRows("SELECT BrID FROM SAM_tBrMst WHERE BrID = @p0 AND (BrID = @p1 OR " &
            "EXISTS (SELECT 1 FROM SAM_tBrAccess WHERE OprBrID = @p1 AND BrID = @p0 AND MnuID = @p2))", strBrID, strOprBrID, strMnuID)
    End Function

    ''' <summary>
    ''' The same class under the name DAL_SAMCommon.DAL_SAMCommon.
    ''' </summary>
    Public Class DAL_SAMCommon : Inherits WELNONO.DAL_SAMCommon : End Class
End Class

Namespace CustInfo.BL
    ''' <summary>
    ''' DAL_SAMCommon under the name WELNONO.CustInfo.BL.DAL_SAMCommon.
    ''' </summary>
    Public Class DAL_SAMCommon : Inherits WELNONO.DAL_SAMCommon : End Class
End Namespace
