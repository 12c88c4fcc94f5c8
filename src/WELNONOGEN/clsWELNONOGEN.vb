Namespace WELNONOGEN
    ''' <summary>
    ''' General helpers that the screens share.
    ''' </summary>
    Public Class clsWELNONOGEN
        ''' <summary>
        ''' The value of the named ev header field in the collections that FuncGetXMLString
        ''' filled, "" when the screen did not send it.
        ''' </summary>
        Public Function FnRtnEntColValue(ByVal arrNodeValueColl() As Collection, ByVal strName As String) As String
            If arrNodeValueColl Is Nothing Then Return ""
            For Each colNode As Collection In arrNodeValueColl
                If colNode("Name") = strName Then Return colNode("Value")
            Next
            Return ""
        End Function
    End Class
End Namespace

Namespace THEMEPROCBSGEN
    ''' <summary>
    ''' clsWELNONOGEN under the product's older name.
    ''' </summary>
    Public Class clsTHEMEPROCBSGEN : Inherits WELNONOGEN.clsWELNONOGEN : End Class
End Namespace
