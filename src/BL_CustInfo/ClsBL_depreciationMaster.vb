' Checks depreciation master screen submissions. Each public method parses the incoming screen XML
' against ScrXmlSchema into entity variables and a DataSet, then rebuilds the response XML from
' them together with any appended message text. FnChkSum reads the checksum from the TBLCONTROL
' row and asks the customer DAL whether it is already recorded, raising message V091 when it is
' and override is not allowed. The key-check methods return an array whose element 0 is a status
' and element 1 the response XML. ScrXmlSchema must be set before any call, and parsed session
' values land in instance fields that each call overwrites.
Imports System.Data
Imports THEMEPROCBSFRW
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports WELNONO.CUS.DAL


Namespace BL_CustInfo
Public Class ClsBL_depreciationMaster

    Dim objErr As New TTErrorHandler.ErrorHandler
    Dim objDAL As New DAL_CustInfo.clsDAL_CustomerMaster
    Dim P_CnStr As String
    Private _ScrXmlSchema As String
    Dim P_strType As String
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Message text passed to and from the XML helper; it is held on the instance rather than per
    ''' call, so it is shared by every method of one object.
    ''' </summary>
    Dim strerrmsg As String
    Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Dim strScreen As String
    ''' <summary>
    ''' Session values read from the entity variables by FnKeyvaldtn and FnChkExists; each call
    ''' overwrites them.
    ''' </summary>
    Dim strcrtdby, strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim mode As String
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim strlang As String
    Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Private intA As Integer
    Private _ScrXmlCaption As String
    Private strCrtdDtTime As String

    ''' <summary>
    ''' Schema handed to FuncGetXMLString on every parse, so it must be set before any method is
    ''' called.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try

            Dim ColnEntVar() As Collection
            Dim dsImpFields As New DataSet
            Dim Strary(2) As String
            Dim StrRtn(2) As String

            ' Parses the screen XML into entity variables and the imported-fields DataSet; the
            ' same pair goes back to FuncSetXMLString so the response mirrors the request.
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsImpFields, strerrmsg, _ScrXmlSchema)
            ' Menu, user, log date, timestamp, browser language and operation tag are copied into
            ' instance fields for later use by the same object.
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            If StrRtn(0) = "0" Then
                StrRtn(0) = "0"
            Else
                StrRtn(0) = "-1"
            End If
            ' Rebuilds the response XML from the parsed data plus any message text gathered so
            ' far.
            StrRtn(1) = objxml.FuncSetXMLString(ColnEntVar, dsImpFields, strerrmsg)

            Return StrRtn
        Catch
            Throw
        End Try
    End Function
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try

            Dim ColnEntVar() As Collection
            Dim dsDepreMst As New DataSet
            Dim strDepreCode As String
            Dim Strary(2) As String
            Dim StrRtn(2) As String
            ' DepreCode is then read from the first TBLCONTROL row, so a missing table or row
            ' throws to the caller.
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsDepreMst, strerrmsg, _ScrXmlSchema)
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strDepreCode = dsDepreMst.Tables("TBLCONTROL").Rows(0)("DepreCode")
            If Strary(0) = "0" Then
                Strary(0) = "0"
                ' V017 is read in the user's browser language and appended under the PROCESS
                ' group.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                Strary(1) = strerrmsg
                Strary(1) = objxml.FuncSetXMLString(ColnEntVar, dsDepreMst, strerrmsg)
            End If

            If Strary(0) = "0" Then
                StrRtn(0) = "0"

            Else
                StrRtn(0) = "-1"

            End If
            ' The response is rebuilt after the status is set, so it includes any message appended
            ' above.
            StrRtn(1) = objxml.FuncSetXMLString(ColnEntVar, dsDepreMst, strerrmsg)
            Return StrRtn

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The unique id, checksum and cusid go to the DAL together; AllowOverride decides whether an
    ''' existing match blocks the submission.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dsControl, dsCksumChk As New DataSet
            Dim strcksum As String
            Dim ChkSumStr(2), strRetVal(2) As String
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsControl, strerrmsg, _ScrXmlSchema)
            ' CheckSum comes from the first TBLCONTROL row; a missing row throws to the caller.
            strcksum = dsControl.Tables("TBLCONTROL").Rows(0)("CheckSum")
            ChkSumStr = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strcksum, cusid)
            ' An empty second element from the DAL means no match XML came back, and the result is
            ' "-1". For example, a non-empty result holding one row with AllowOverride False gives
            ' "0" plus V091.
            If ChkSumStr(1) <> "" Then
                dsCksumChk = ObjTTdll.FnXMLToDS(ChkSumStr(1), "")
                If AllowOverride = False Then
                    If dsCksumChk.Tables.Count > 0 Then
                        If dsCksumChk.Tables(0).Rows.Count > 0 Then
                            ChkSumStr(0) = "0"
                            ' V091 is read for en-US, not the user's language, and filed under
                            ' BREXCEPTIONS; the rebuilt screen XML then replaces the DAL's XML in
                            ' element 1.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            ChkSumStr(1) = strerrmsg
                            ChkSumStr(1) = objxml.FuncSetXMLString(ColnEntVar, dsControl, strerrmsg)

                        Else
                            ChkSumStr(0) = "-1"

                        End If
                    Else
                        ChkSumStr(0) = "-1"
                    End If
                ElseIf AllowOverride = True Then
                    ' With override allowed, the DAL's array goes back unchanged, both status and
                    ' XML.
                    Return ChkSumStr
                Else
                    ChkSumStr(0) = "-1"
                End If

            Else
                ChkSumStr(0) = "-1"
            End If


            Return ChkSumStr
        Catch
            Throw
        End Try
    End Function

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

End Class
End Namespace
