Namespace DAL_CustInfo
    ''' <summary>
    ''' The dividend calculation's lookups.
    ''' </summary>
    Public Class ClsDal_DivCalc
        ''' <summary>
        ''' "0" when a dividend calculation from this year with this option type already exists.
        ''' </summary>
        Public Function FuncCus_sValidDivCalc(ByVal strUniqueID As String, ByVal strFromYear As String, ByVal strOptionType As String) As String()
            Return FnStatus(Not FnHasRows("SELECT FromYear FROM INT_tDivCalc WHERE FromYear = @p0 AND OptionType = @p1", strFromYear, strOptionType))
        End Function
    End Class
End Namespace
