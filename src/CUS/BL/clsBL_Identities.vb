' Checks identity records by short description and looks them up, passing all data access to
' clsDAL_Identities. Both checks parse the screen XML with ScrXmlSchema and read the browser
' language. They take ShrtDescr from the first row of the first table and ask the data layer about
' it. A "0" in the first slot of the reply adds a message and sets status "0". In both checks slot
' 1 returns the screen XML rebuilt with strerrmsg.
Imports WELNONO.CUS.DAL
Imports WELNONOFRW.FRW

Namespace CUS.BL
Public Class clsBL_Identities
    Private objttdev As New TTDeveloper.StrManip
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objxml As New TTXMLMessage.clsXMLMessage
    Private objErr As New TTErrorHandler.ErrorHandler
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private objDAL As New clsDAL_Identities
    Private P_CnStr As String
    Private P_strType As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private mode, strlang As String
    Private strerrmsg As String
    Dim StrtblNm, StrFldNm As String
    Dim StrMsgParam, strerrmsg1 As String
    Private dsxml As DataSet

    ''' <summary>
    ''' Declared without a return type, so it returns Object and the caller receives Nothing. It
    ''' only passes initialisation to the data layer, and errors propagate.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            objDAL.FuncInitComp()
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Only uniqueid and SDesc reach the data layer, and its string reply is returned unchanged.
    ''' </summary>
    Public Function FuncSelectDetails(ByVal uniqueid As String, ByVal SDesc As String, ByVal Desc As String) As String
        Try
            Return objDAL.FuncCUS_sSelIdentities(uniqueid, SDesc)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnChkInsShrtDescr(ByVal strxml As String, ByVal struniqueid As String) As String()
        Dim colParam() As Collection
        Dim dsxml As New DataSet
        Dim IntResult As Integer
        Dim CurCode, ErrMsg, Appendingstr As String
        Dim StrRet(), StrLclRet() As String
        Dim ReturnValue As String
        ReDim StrRet(2), StrLclRet(2)
        Dim Desc, ShrtDesc As String

        Try
            ReDim StrRet(2), StrLclRet(2)
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            ' Takes ShrtDescr from row 0 of the first table, whatever that table is named. An
            ' empty DataSet or a missing column throws.
            ShrtDesc = dsxml.Tables(0).Rows(0)("ShrtDescr")
            StrRet = objDAL.Fn_schkInsShrtDescr(struniqueid, ShrtDesc)
            If StrRet(0) = "0" Then
                ' V008 is appended as plain resource text in the user's language, with no field
                ' caption, unlike V025 in the modify check.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", objttdev.FNReadResource("V008", strlang, "MSG"), "")
                StrLclRet(1) = strerrmsg
                StrLclRet(0) = "0"
            End If

            ' The status follows the data layer: "0" stays "0", and anything else, including
            ' Nothing, becomes "-1".
            If StrRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            StrLclRet(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnChkModShrtDescr(ByVal strxml As String, ByVal struniqueid As String) As String()
        Dim colParam() As Collection
        Dim IntResult, intC As Integer
        Dim CurCode, ErrMsg, Appendingstr As String
        Dim StrRet(), StrLclRet() As String
        Dim dsxml As New DataSet
        Dim WhereClause As String
        Dim index As Integer
        Dim ReturnValue As String
        ReDim StrRet(2), StrLclRet(2)
        Dim Desc, ShrtDesc As String
        Dim strMsg As String

        Try
            ReDim StrRet(2), StrLclRet(2)
            ' Table and field names are stored in instance fields and used to look up the caption
            ' for the V025 text.
            StrtblNm = "CUS_tIdentities" : StrFldNm = "ShrtDescr"
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            ShrtDesc = dsxml.Tables(0).Rows(0)("ShrtDescr")
            StrRet = objDAL.Fn_schkModShrtDescr(struniqueid, ShrtDesc)
            If StrRet(0) = "0" Then
                ' The caption of CUS_tIdentities.ShrtDescr is combined with the V025 resource text
                ' by FnAssgnMsgParam before it is appended.
                StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V025", strlang, "MSG")
                strMsg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsg, "")
                StrRet(1) = strerrmsg
                StrLclRet(0) = "0"
            End If
            If StrRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            ' Slot 1 is the screen XML with any V025 message attached.
            StrLclRet(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    ''' <summary>
    ''' Required by the parse call in both checks.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
End Class

End Namespace
