' Checks image records by type and looks them up, passing all data access to clsDAL_Images. Each
' check parses the screen XML with ScrXmlSchema and reads the browser language. It takes ImgType
' from row 0 of the first table and passes it to the data layer. A "0" in the first slot of the
' reply builds a message from the CUS_tImg.ImgType caption and a resource text, and sets status
' "0". Any other reply gives "-1". ScrXmlSchema and ScrXmlCaption must both be set before a check
' runs.
Imports WELNONOFRW.FRW
Imports WELNONO.CUS.DAL
Namespace CUS.BL
''' <summary>
''' Business rules for image records. On insert an image type already in use gives V023; on modify an
''' unknown one gives V025. The screen XML is returned with the message attached.
''' </summary>
Public Class clsBL_Images
    Private objErr As New TTErrorHandler.ErrorHandler
    Private objDAL As New clsDAL_Images
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private objttdev As New TTDeveloper.StrManip
    Private objxml As New TTXMLMessage.clsXMLMessage
    Private P_CnStr As String
    Private P_strType As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private mode, strlang As String
    ''' <summary>
    ''' Shared by both checks. Each append builds on its current value, and the rebuilt XML carries
    ''' it.
    ''' </summary>
    Private strerrmsg As String
    Dim StrtblNm, StrFldNm As String
    Dim StrMsgParam, strerrmsg1 As String

    ''' <summary>
    ''' Has no return type, so callers get Nothing. Its only effect is the data layer's
    ''' initialisation, and any exception is rethrown.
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
    ''' Returns the data layer's string for the unique ID and image type unchanged.
    ''' </summary>
    Public Function FuncSelectDetails(ByVal uniqueid As String, ByVal ImgType As String) As String
        Try
            Return objDAL.FuncCUS_sSelImage(uniqueid, ImgType)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnChkInsImgType(ByVal strxml As String, ByVal struniqueid As String) As String()
        Dim colParam() As Collection
        Dim dsxml As New DataSet
        Dim IntResult As Integer
        Dim CurCode, ErrMsg, Appendingstr As String
        Dim StrRet(), StrLclRet() As String
        Dim ReturnValue, strImgType As String
        ReDim StrRet(2), StrLclRet(2)
        Dim Desc, ShrtDesc As String
        ' These locals hide the class fields of the same names, so the insert check leaves those
        ' fields unchanged while the modify check writes them.
        Dim StrtblNm, StrFldNm, StrMsgParam, strerrmsg1, strMsg As String
        Try
            ReDim StrRet(2), StrLclRet(2)
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            ' Needs ImgType in row 0 of the first table. An empty DataSet or a missing column
            ' throws to the caller.
            strImgType = dsxml.Tables(0).Rows(0)("ImgType")
            StrtblNm = "CUS_tImg" : StrFldNm = "ImgType"
            StrRet = objDAL.Fn_schkInsImgType(struniqueid, strImgType)
            If StrRet(0) = "0" Then
                ' The CUS_tImg.ImgType caption and the resource text in the user's language are
                ' combined by FnAssgnMsgParam, then appended under the same code.
                StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V023", strlang, "MSG")
                strMsg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strMsg, "")
                StrRet(1) = strerrmsg
                StrLclRet(0) = "0"
            End If
            ' "0" from the data layer stays "0". Any other value, including Nothing, becomes "-1".
            If StrRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            ' Slot 1 is the screen XML rebuilt with strerrmsg, whether or not a message was added.
            StrLclRet(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Function FnChkModImgType(ByVal strxml As String, ByVal struniqueid As String) As String()
        Dim colParam() As Collection
        Dim IntResult, intC As Integer
        Dim CurCode, ErrMsg, Appendingstr As String
        Dim StrRet(), StrLclRet() As String
        Dim dsxml As New DataSet
        Dim WhereClause As String
        Dim index As Integer
        Dim ReturnValue, strImgType As String
        ReDim StrRet(2), StrLclRet(2)
        Dim Desc, ShrtDesc As String
        Dim strMsg As String

        Try
            ReDim StrRet(2), StrLclRet(2)
            ' Writes the shared table and field name fields, unlike the insert check, which uses
            ' locals.
            StrtblNm = "CUS_tImg" : StrFldNm = "ImgType"
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            strImgType = dsxml.Tables(0).Rows(0)("ImgType")
            ' From here on the flow matches the insert check. Only the data layer call and the
            ' resource code differ.
            StrRet = objDAL.Fn_schkModImgType(struniqueid, strImgType)
            If StrRet(0) = "0" Then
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
            StrLclRet(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passed to every parse, so it must be set before either check is called.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the captions that fill the message text in both checks.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
End Class
End Namespace
