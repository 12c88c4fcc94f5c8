' Validates constitution codes for insert, modify and delete requests, and passes initialisation
' and detail lookups straight to clsDAL_Constitution. Each check parses the request XML into an
' envelope collection and a DataSet using the schema in ScrXmlSchema. It then asks the DAL about
' the ConstCode in the first row, and appends a validation message to the instance field strerrmsg
' when the DAL reports a failure. Results come back as a three-element array: element 0 is "0" for
' a failed check and "-1" otherwise, element 1 carries XML or message text, and element 2 stays
' Nothing.
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports WELNONO.CUS.DAL   '------> Reference of Data Access Layer; 
Imports THEMEPROCBSFRW.FRW.TTXMLMessage

Namespace CUS.BL  '------> Business Logic; Namespace is mandatory
Public Class clsBL_Constitution
    Private objErr As New ErrorHandler
    Private objDAL As New clsDAL_Constitution
    Private ObjTHEMEPROCBS As New clsTHEMEPROCBS
    Private objxml As New clsXMLMessage
    Private objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Private objttdev As New StrManip

    ''' <summary>
    ''' Only set through ScrXmlSchema, and read by all three check methods when they parse the
    ''' request XML.
    ''' </summary>
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Source of the field captions inserted into messages by FnChkInsConsCode; FnChkDelConsCode
    ''' also copies it to the DAL.
    ''' </summary>
    Private _ScrXmlCaption As String
    Private P_strType As String
    Private P_CnStr As String

#Region "property variables"
    ''' <summary>
    ''' strerrmsg is instance state: each check passes it to FuncGetXMLString and then extends it
    ''' with FuncAppendMessage, so calls on one instance share it.
    ''' </summary>
    Dim strerrmsg, strscreen As String
    ''' <summary>
    ''' Filled from the envelope on every check; of these, only strlang is read again, to pick the
    ''' message language.
    ''' </summary>
    Dim strcrtdby, strcrtddt, struniqueid, strMnuId, strlang, mode As String
    Dim retval As String
    Private intretval, intResult As Integer
#End Region

    ''' <summary>
    ''' Declared without a return type and with no Return, so it returns Nothing; any DAL exception
    ''' is rethrown unchanged.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            objDAL.FuncInitComp()
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever string the DAL select produces for the given values; nothing is checked
    ''' here.
    ''' </summary>
    Public Function FuncSelectDetails(ByVal UniqueId As String, ByVal values As String) As String

        Try
            FuncSelectDetails = objDAL.FuncCUS_sSelConstitution(UniqueId, values)
        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Checks a new ConstCode; when the DAL answers "0" in element 0, the
    ''' CUS_tConstitution.CONSTCODE caption is put into resource message V023 and appended as a
    ''' VALIDATION message.
    ''' </summary>
    Public Function FnChkInsConsCode(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim coll() As Collection
        Dim rsSrc As DataSet
        Dim strPara, strValue As String
        Dim dtInsert As Date
        Dim Key As Integer

        Dim strArrVal() As String
        Dim msgCode As String
        Dim msgTxt As String
        Dim strArrMsg() As String
        Dim strmsg As String
        Dim strerrparam As String
        Try

            rsSrc = New DataSet
            strArrVal = New String(2) {}
            strArrMsg = New String(2) {}

            objxml.FuncGetXMLString(strxml, coll, rsSrc, strerrmsg, _ScrXmlSchema)

            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrBrwLang")
            strMnuId = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evMnuId")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evOprtnTag")

            ' Needs a first table with at least one row, otherwise this throws; CStr of a DBNull
            ' ConstCode throws InvalidCastException.
            strValue = CStr(rsSrc.Tables(0).Rows(0).Item("ConstCode"))
            Dim strTblName As String = "CUS_tConstitution"
            Dim strFldName As String = "CONSTCODE"
            ' The DAL result replaces the empty array made above and must have at least one
            ' element, since element 0 is read next.
            strArrMsg = objDAL.Fn_schkINSCONSTCODE(struniqueid, strValue)

            Dim strParam As String
            Dim strxmlmsg As String
            If strArrMsg(0) = "0" Then
                strerrparam = objxml.FnReadCaption(_ScrXmlCaption, strTblName, strFldName)
                strmsg = objttdev.FNReadResource("V023", strlang, "MSG")
                strxmlmsg = objxml.FnAssgnMsgParam(strerrparam, strmsg)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strxmlmsg, "")
                strArrMsg(1) = strerrmsg
                strArrVal(0) = "0"
            End If

            ' Example: the DAL returns {"0", ...}, so element 0 becomes "0" and the XML carries
            ' V023; for "1", an empty string or Nothing in element 0 it becomes "-1".
            If strArrMsg(0) = "0" Then
                strArrVal(0) = "0"
            Else
                strArrVal(0) = "-1"
            End If

            ' Element 1 is the request rebuilt from the parsed collection and DataSet together
            ' with the accumulated messages.
            strArrVal(1) = objxml.FuncSetXMLString(coll, rsSrc, strerrmsg)

            Return strArrVal

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Checks whether a ConstCode may be deleted; the outcome rests on FnConstitutionChk.
    ''' </summary>
    Public Function FnChkDelConsCode(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim coll() As Collection
        Dim rsSrc As DataSet
        Dim strPara, strValue As String
        Dim dtInsert As Date
        Dim Key As Integer
        Dim strArrVal() As String
        Dim msgCode As String
        Dim msgTxt As String
        Dim strArrMsg() As String
        Dim strmsg As String
        Dim strerrparam As String
        Try
            rsSrc = New DataSet
            strArrVal = New String(2) {}
            strArrMsg = New String(2) {}

            objxml.FuncGetXMLString(strxml, coll, rsSrc, strerrmsg, _ScrXmlSchema)

            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrBrwLang")
            strMnuId = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evMnuId")

            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evOprtnTag")
            strValue = CStr(rsSrc.Tables(0).Rows(0).Item("ConstCode"))
            strArrMsg = objDAL.Fn_schkModCONSTCODE(struniqueid, strValue)

            ' Copied onto the DAL before FnConstitutionChk is called, so that call sees this
            ' screen's schema and caption.
            objDAL.ScrXmlCaption = _ScrXmlCaption
            objDAL.ScrXmlSchema = _ScrXmlSchema

            retval = objDAL.FnConstitutionChk(struniqueid, strValue)

            ' Any answer other than "-1" fails, including Nothing, which VB compares as an empty
            ' string; on both paths element 1 is the raw message text, not rebuilt XML as in the
            ' insert and modify checks.
            If retval <> "-1" Then
                strArrVal(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V099", "VALIDATION", objttdev.FNReadResource("V099", strlang, "MSG"), "")
                strArrVal(1) = strerrmsg
                Return strArrVal
            ElseIf retval = "-1" Then
                strArrVal(0) = "-1"
                strArrVal(1) = strerrmsg
                Return strArrVal
            End If

        Catch
            Throw
        End Try


    End Function
    ''' <summary>
    ''' Checks a ConstCode for modification; a "0" from Fn_schkModCONSTCODE appends resource message
    ''' V017 with no caption parameter.
    ''' </summary>
    Public Function FnChkModConsCode(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim coll() As Collection
        Dim rsSrc As DataSet
        Dim strPara, strValue As String
        Dim dtInsert As Date
        Dim Key As Integer
        Dim strArrVal() As String
        Dim msgCode As String
        Dim msgTxt As String
        Dim strArrMsg() As String
        Dim strmsg As String
        Dim strerrparam As String
        Try
            rsSrc = New DataSet
            strArrVal = New String(2) {}
            strArrMsg = New String(2) {}

            objxml.FuncGetXMLString(strxml, coll, rsSrc, strerrmsg, _ScrXmlSchema)

            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrBrwLang")
            strMnuId = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evMnuId")

            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evOprtnTag")
            strValue = CStr(rsSrc.Tables(0).Rows(0).Item("ConstCode"))
            strArrMsg = objDAL.Fn_schkModCONSTCODE(struniqueid, strValue)

            If strArrMsg(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strlang, "MSG"), "")
                strArrMsg(1) = strerrmsg
                strArrVal(0) = "0"
            End If

            If strArrMsg(0) = "0" Then
                strArrVal(0) = "0"
            Else
                strArrVal(0) = "-1"
            End If

            strArrVal(1) = objxml.FuncSetXMLString(coll, rsSrc, strerrmsg)

            Return strArrVal

        Catch
            Throw
        End Try


    End Function

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

End Class
End Namespace
