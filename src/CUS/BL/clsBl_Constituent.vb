' Validates constituent codes for insert and modify requests, and forwards initialisation and
' detail lookups to clsDAL_Constituent. Both checks parse the request XML with the schema from
' ScrXmlSchema and take ConsCode from the first row of the first table. They ask the DAL about it
' and, when it answers "0", append a validation message to the shared strerrmsg field. Each
' returns a three-element array: element 0 is "0" on failure and "-1" otherwise, and element 1 is
' the request rebuilt as XML with the messages.
Option Strict On
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports WELNONO.CUS.DAL   '------> Reference of Data Access Layer; 
Imports THEMEPROCBSFRW.FRW.TTXMLMessage


Namespace CUS.BL  '------> Business Logic; Namespace is mandatory
Public Class clsBl_Constituent
    Private objErr As New ErrorHandler
    Private objDAL As New clsDAL_Constituent
    Private ObjTHEMEPROCBS As New clsTHEMEPROCBS
    Private objxml As New clsXMLMessage
    Private objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Private objttdev As New StrManip
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private P_strType As String
    Private P_CnStr As String
#Region "property variables"
    ''' <summary>
    ''' Instance state shared by both checks: passed into the parse and then extended by
    ''' FuncAppendMessage.
    ''' </summary>
    Dim strerrmsg As String
    ''' <summary>
    ''' Filled from the envelope on every check; only strlang is read again, to choose the message
    ''' language.
    ''' </summary>
    Dim strscreen, strcrtdby, strcrtddt, struniqueid, strlang, mode As String
    Private intResult As Integer
#End Region

    ''' <summary>
    ''' Has no Return, so it yields Nothing; DAL errors are rethrown unchanged.
    ''' </summary>
    Public Function FuncInitComp() As Object
        Try
            objDAL.FuncInitComp()
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Passes the unique ID and code to the DAL select and returns its string as is.
    ''' </summary>
    Public Function FuncSelectDetails(ByVal uniqueid As String, ByVal ConsCode As String) As String

        Try
            FuncSelectDetails = objDAL.FuncCUS_sSelConstituent(uniqueid, ConsCode)
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Insert check: a "0" from Fn_schkConsCode puts the CUS_tConstituent.ConsCode caption into
    ''' resource message V023.
    ''' </summary>
    Public Function FnChkConsCode(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim coll() As Collection
        Dim rsSrc As DataSet
        Dim strPara, strValue As String
        Dim dtInsert As Date
        Dim Key As Integer

        Dim strArrVal As String()
        Dim msgCode As String
        Dim msgTxt As String
        Dim strArrMsg As String()
        Dim strmsg As String
        Dim strerrparam As String
        Try

            rsSrc = New DataSet
            strArrMsg = New String(2) {}
            strArrVal = New String(2) {}

            objxml.FuncGetXMLString(strxml, coll, rsSrc, strerrmsg, _ScrXmlSchema)

            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evOprtnTag")

            ' Needs a first table with a row, otherwise this throws; a DBNull ConsCode makes CStr
            ' throw.
            strValue = CStr(rsSrc.Tables(0).Rows(0).Item("ConsCode"))
            Dim strTblName As String = "CUS_tConstituent"
            Dim strFldName As String = "ConsCode"
            ' Element 0 of the DAL array decides the outcome, so the array must come back with at
            ' least one element.
            strArrMsg = objDAL.Fn_schkConsCode(struniqueid, strValue)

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

            ' Example: DAL element 0 "0" gives {"0", XML with V023, Nothing}; any other value,
            ' Nothing included, gives "-1" and XML without the V023 message.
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
    ''' <summary>
    ''' Modify check: same flow with Fn_schkModConsCode and resource message V017, which is appended
    ''' without a caption parameter.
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

            strscreen = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evLogDt")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(coll, "evOprtnTag")

            strValue = CStr(rsSrc.Tables(0).Rows(0).Item("ConsCode"))
            strArrMsg = objDAL.Fn_schkModConsCode(struniqueid, strValue)

            If strArrMsg(0) = "0" Then
                strmsg = objttdev.FNReadResource("V017", strlang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", strmsg, "")
                strArrMsg(1) = strerrmsg
                strArrVal(0) = "0"
            End If

            If strArrMsg(0) = "0" Then
                strArrVal(0) = "0"
            Else
                strArrVal(0) = "-1"
            End If

            ' The rebuilt XML is returned whether or not the check failed.
            strArrVal(1) = objxml.FuncSetXMLString(coll, rsSrc, strerrmsg)

            Return strArrVal

        Catch
            Throw
        End Try

    End Function

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
End Class
End Namespace
