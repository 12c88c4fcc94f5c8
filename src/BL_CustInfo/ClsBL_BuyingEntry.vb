' Parses a screen's XML request through the shared message helper, copies session values into
' fields, and answers with a three-slot array: slot 0 holds "0" or "-1", and slot 1 usually holds
' the rebuilt request XML with appended messages. Only FnChkSum reaches the data layer, by sending
' the TBLCONTROL checksum and a customer id to clsDAL_CustomerMaster. All three methods share the
' message buffer, the session fields and the schema, so ScrXmlSchema has to be assigned before the
' first call.
Imports System.Data
Imports System.Data.SqlClient
Imports THEMEPROCBSFRW
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.TTlicense
Imports THEMEPROCBSFRW.TTXMLMessage
Imports THEMEPROCBSFRW.TTDBTransfer
Imports THEMEPROCBS.DAL_CustInfo
Namespace BL_CustInfo
Public Class ClsBL_BuyingEntry
    Dim objErr As New FRW.TTErrorHandler.ErrorHandler
    ''' <summary>
    ''' Used only by FnChkSum, for the checksum query.
    ''' </summary>
    Private objDAL As New clsDAL_CustomerMaster

    Dim P_CnStr As String
    ''' <summary>
    ''' Every method hands this value to FuncGetXMLString as the parse schema.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


    Dim P_strType As String
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objxml As New TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Message text that all methods append to and that the class never resets, so an instance
    ''' carries earlier messages into later calls.
    ''' </summary>
    Dim strerrmsg As String
    Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim mode As String
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim strlang As String
    Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    Dim _ScrXmlSchema As String
    ''' <summary>
    ''' Session values land in fields for later use. The key assigned to the ByVal struniqueid is
    ''' local only, and its last value is menu id, user id and log date concatenated.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dsxml As New DataSet
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            struniqueid = strScreen + strcrtdby + strCrtdDtTime
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            struniqueid = strScreen + strcrtdby + strcrtddt
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            Dim strTblName As String
            If mode = "N" Or mode = "M" Or mode = "V" Then
                strTblName = "TBLCONTROL"
                Dim objdal As New DAL_SAMCommon
                strTblName = ""
                Dim Dttm As String = ""
                Dim CtrlId As String = ""
                Dim VwName As String = ""
            End If

            ' Nothing earlier sets StrRet(0); VB compares its Nothing value as "", so the Else
            ' branch applies and slot 0 is "-1".
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' Rebuilds the request XML from the parsed data and the current message buffer.
            StrRet(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Repeats the session reads of FnKeyvaldtn. StrRet is a new local array, so the V017 branch
    ''' depends on its slot 0 being "0", and the message would use the request's language.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dsxml As New DataSet
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                StrRet(1) = strerrmsg
                StrRet(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            End If
            If StrRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            ' Built after the status, so the returned XML includes every message still in
            ' strerrmsg.
            StrLclRet(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return StrLclRet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks the request checksum through the DAL. Without override, a non-empty first result
    ''' table yields "0" plus the V091 message, and anything else yields "-1". With override, the
    ''' DAL array is returned as it came.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dsxml As New DataSet
            Dim dsreturn As New DataSet
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)
            ' Throws when TBLCONTROL is absent or empty; the error goes back through the Catch.
            Dim ChkSum As String = dsxml.Tables("TBLCONTROL").Rows(0).Item("CheckSum")

            StrLclRet = objDAL.FuncCUS_sSelCheckSum(strUniqueid, ChkSum, cusid)

            ' Nothing compares equal to "" here, so an unset slot 1 counts as no result and gives
            ' "-1".
            If StrLclRet(1) <> "" Then
                dsreturn = ObjTTdll.FnXMLToDS(StrLclRet(1), "")
                If AllowOverride = False Then
                    If dsreturn.Tables.Count > 0 Then

                        If dsreturn.Tables(0).Rows.Count > 0 Then
                            StrLclRet(0) = "0"
                            ' The V091 text is always read in en-US.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            StrLclRet(1) = strerrmsg
                            ' The DAL XML in slot 1 is overwritten with the rebuilt request.
                            StrLclRet(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
                        Else
                            StrLclRet(0) = "-1"
                        End If
                    Else
                        StrLclRet(0) = "-1"
                    End If
                Else
                    ' Override allowed: the DAL array is returned without changing its status.
                    If AllowOverride = True Then
                        Return StrLclRet
                    Else
                        StrLclRet(0) = "-1"
                    End If
                End If
            Else
                StrLclRet(0) = "-1"
            End If
            Return StrLclRet
        Catch
            Throw
        End Try

    End Function
#Region "Properties"
    ''' <summary>
    ''' Kept for callers; the methods here never read it.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
#End Region
#Region "PrivateVariables"
    Dim _ScrXmlCaption As String
    ''' <summary>
    ''' Last evDateTime read from a request.
    ''' </summary>
    Dim strCrtdDtTime As String
#End Region

End Class
End Namespace
