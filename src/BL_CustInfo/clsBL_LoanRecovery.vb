' Validates customer master requests that arrive as XML and hands the same XML back with any
' validation messages attached. Each public function parses the request with the screen schema
' into entity-variable collections and a DataSet, then calls data-access checks on row 0 of the
' request tables. Failed checks add localized messages to the shared strerrmsg field, and the
' result is returned as a string array whose element 0 is "0" for a failure. ScrXmlSchema, and for
' caption lookups ScrXmlCaption, must be set before any function is called. FnKeyvaldtn and
' FnChkExists overwrite the session fields read from the request on each call.
Imports WELNONOFRW.FRW

Imports WELNONO.DAL_WELNONO
Imports WELNONO.DAL_CustInfo
Imports WELNONO.WELNONOGEN

Namespace BL_CustInfo
''' <summary>
''' Instance fields carry request values, the message text and helper objects between the steps of
''' one call, so each call depends on values the previous step left in them.
''' </summary>
Public Class clsBL_LoanRecovery
    '''This Object Intialisation
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    ''' <summary>
    ''' Customer master data access used for the customer ID, product, ID proof, constitution type,
    ''' introducer, employee, existence and checksum checks.
    ''' </summary>
    Dim objDAL As New DAL_CustInfo.clsDAL_CustomerMaster
    ''' <summary>
    ''' Shared lookups used for the constitution, constituent and introducer customer ID checks.
    ''' </summary>
    Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    '***************************************
    '****** Description:Declaration of ConnectionString and Gentable
    Dim P_CnStr As String
    ''' <summary>
    ''' Backing field for ScrXmlSchema; every function passes it to FuncGetXMLString to parse the
    ''' request.
    ''' </summary>
    Dim _ScrXmlSchema As String
    Dim P_strType As String
    '***************************************
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Parses the request, reads field captions, builds message text, appends messages and
    ''' serializes the result XML.
    ''' </summary>
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Message text built up by FuncAppendMessage on each failed check; it is written into the
    ''' returned XML, and FuncGetXMLString also receives it when parsing.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Menu ID from the request; FnIsValidBrId receives it.
    ''' </summary>
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer

    Dim struniqueid As String
    ''' <summary>
    ''' Operation tag from the request; FnKeyvaldtn picks its checks from it: N, M and V take the
    ''' key checks, and any other tag takes the field checks, with NC, MC and GC adding more.
    ''' </summary>
    Dim mode As String
    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Browser language from the request, used to read localized message text.
    ''' </summary>
    Dim strlang As String
    Dim dsxml As DataSet
    Dim strscreenxml As String
    ''' <summary>
    ''' Age result for constitution code "17": 0 means the customer counts as 18 or older.
    ''' </summary>
    Dim intAgeFlag As Integer
    Dim _ScrXmlCaption As String
    Dim strCrtdDtTime As String

    ''' <summary>
    ''' Schema that all three functions pass to FuncGetXMLString; set it before calling them.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Runs the checks chosen by the operation tag and keeps going after a failure, so one response
    ''' can report every failed field. A failure sets strRes(0) to "0" and appends a message. At the
    ''' end, any other value becomes "-1", so "-1" means every check passed. strRes(1) holds the
    ''' request XML serialized again with the messages.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim ds As DataSet = New DataSet()
            ' Upper bound 2 gives three slots; strRes(0) stays Nothing unless a check fails.
            Dim strRes(2) As String
            Dim strMsg(2) As String
            ' Fills ColnEntVar and ds from the request XML using _ScrXmlSchema, so ScrXmlSchema
            ' must be set before calling. ScrXmlCaption must also be set, or the caption lookups
            ' below get nothing.
            objxml.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            ' Session values come from the entity-variable collections, not from the DataSet
            ' tables.
            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            Dim strkeyvalue = ""
            Dim strkeyfield = ""
            Dim strkeycol = ""
            Dim strerror = ""
            Dim strfldcapt = ""

            ' New, modify and view requests check that the customer's branch is valid for the
            ' operating branch and screen; a False result adds V025 with the BrId caption.
            If mode = "N" Or mode = "M" Or mode = "V" Then
                ' Reads row 0, so CUS_tCusMst must have at least one row or the exception is
                ' rethrown to the caller.
                strkeyvalue = ds.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                strkeyfield = "BrId"
                strfldcapt = "CUS_tCusMst"
                Dim objDalOps As New DAL_SAMCommon.DAL_SAMCommon
                Dim BlnRes As Boolean
                Dim strOprBrID As String
                strOprBrID = ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                BlnRes = objDalOps.FnIsValidBrId(struniqueid, strkeyvalue, strOprBrID, strScreen)
                If BlnRes = False Then
                    strfldcapt = objxml.FnReadCaption(_ScrXmlCaption, strfldcapt, strkeyfield)
                    strerror = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strPrgmMsg As String = objxml.FnAssgnMsgParam(strfldcapt, strerror)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strPrgmMsg, "")
                    strMsg(1) = strerrmsg
                    strRes(0) = "0"
                End If
                ' Cleared so the customer ID check below starts with empty values.
                strkeyfield = ""
                strfldcapt = ""
                strerror = ""
            End If

            ' Modify and view also need an existing customer ID. strMsg is replaced by the DAL
            ' result, but earlier messages remain in strerrmsg.
            If mode = "M" Or mode = "V" Then
                Dim custid As Object
                custid = ds.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                strkeyfield = "CusID"
                strfldcapt = "CUS_tCusMst"
                strMsg = objDAL.FunCusIDChk(struniqueid, custid)
                If strMsg(0) = "0" Then
                    strfldcapt = objxml.FnReadCaption(_ScrXmlCaption, strfldcapt, strkeyfield)
                    strerror = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strPrgmMsg As String = objxml.FnAssgnMsgParam(strfldcapt, strerror)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strPrgmMsg, "")
                    strMsg(1) = strerrmsg
                    strRes(0) = "0"
                End If
            End If
            strkeyvalue = ""

            ' Every other tag runs the field-level checks; an empty Address in TBLCONTROL adds
            ' V001.
            If mode <> "N" And mode <> "M" And mode <> "V" Then
                strkeyvalue = ""
                strkeyfield = "TBLCONTROL"
                strkeycol = "Address"

                If ds.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                    strfldcapt = objxml.FnReadCaption(_ScrXmlCaption, strkeyfield, strkeycol)
                    strerror = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    Dim strPrgmMsg As String = objxml.FnAssgnMsgParam(strfldcapt, strerror)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", strPrgmMsg, "")
                    strMsg(1) = strerrmsg
                    strRes(0) = "0"
                End If

                ' Constitution code is checked only when it is not empty; a result of "0" in
                ' element 0 adds V002 with the ConstCode caption.
                strkeyvalue = ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                strkeyfield = "CUS_tCusMst"
                strkeycol = "ConstCode"

                If strkeyvalue <> "" Then
                    strMsg = objdalcom.FuncIsValidConstitution(struniqueid, strkeyvalue)
                    If strMsg(0) = "0" Then
                        strfldcapt = objxml.FnReadCaption(_ScrXmlCaption, strkeyfield, strkeycol)
                        strerror = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strPrgmMsg As String = objxml.FnAssgnMsgParam(strfldcapt, strerror)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strPrgmMsg, "")
                        strMsg(1) = strerrmsg
                        strRes(0) = "0"
                    End If
                End If

                ' Member customers must also have valid share account values, so CUS_tShrAcctMst
                ' needs a row here.
                If ds.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then
                    strkeyfield = ""
                    strkeycol = ""
                    strfldcapt = ""
                    strerror = ""
                    strkeyvalue = ""
                    strkeyvalue = ds.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                    strkeyfield = "CUS_tShrAcctMst"
                    strkeycol = "Constituent"

                    If strkeyvalue <> "" Then
                        strMsg = objdalcom.FuncIsValidConstituent(struniqueid, strkeyvalue)
                        If strMsg(0) = "0" Then
                            strfldcapt = objxml.FnReadCaption(_ScrXmlCaption, strkeyfield, strkeycol)
                            strerror = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strPrgmMsg As String = objxml.FnAssgnMsgParam(strfldcapt, strerror)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strPrgmMsg, "")
                            strMsg(1) = strerrmsg
                            strRes(0) = "0"
                        End If
                    End If

                    strkeyfield = ""
                    strkeycol = ""
                    strfldcapt = ""
                    strerror = ""
                    strkeyvalue = ""
                    ' Share product ID is checked against the product lookup in the same way as
                    ' the constituent.
                    strkeyvalue = ds.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                    strkeyfield = "CUS_tShrAcctMst"
                    strkeycol = "PrdID"

                    If strkeyvalue <> "" Then
                        strMsg = objDAL.FuncIsValidProduct(struniqueid, strkeyvalue)
                        If strMsg(0) = "0" Then
                            strfldcapt = objxml.FnReadCaption(_ScrXmlCaption, strkeyfield, strkeycol)
                            strerror = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strPrgmMsg As String = objxml.FnAssgnMsgParam(strfldcapt, strerror)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strPrgmMsg, "")
                            strMsg(1) = strerrmsg
                            strRes(0) = "0"
                        End If
                    End If
                End If

                strkeyfield = ""
                strkeycol = ""
                strfldcapt = ""
                strerror = ""
                strkeyvalue = ""
                ' A non-empty introducer must be a valid customer ID; the NC/MC/GC block checks it
                ' again with the introducer's branch.
                strkeyvalue = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                strkeyfield = "CUS_tCusMst"
                strkeycol = "IntroducerID"

                If strkeyvalue <> "" Then
                    strMsg = objdalcom.FuncIsValidCusID(struniqueid, strkeyvalue)
                    If strMsg(0) = "0" Then
                        strfldcapt = objxml.FnReadCaption(_ScrXmlCaption, strkeyfield, strkeycol)
                        strerror = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strPrgmMsg As String = objxml.FnAssgnMsgParam(strfldcapt, strerror)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strPrgmMsg, "")
                        strMsg(1) = strerrmsg
                        strRes(0) = "0"
                    End If
                End If

                ' NC, MC and GC tags add ID proof, age, introducer-branch checks on top of the
                ' field checks.
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                    Dim dsAddID As New DataSet
                    Dim dsXML As DataSet = New DataSet()

                    strkeyfield = "CUS_tMemTypes"
                    strkeycol = "IdShrtDescr"
                    ' ID proof rows come as grid XML stored in the Description_GrdXml column of
                    ' the CUS_tMemTypes row.
                    Dim xmlstrAddID As String = ds.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                    dsAddID = ObjTTdll.FnXMLToDS(xmlstrAddID, "")
                    ' The grid XML is round-tripped through a DataSet, then escaped entities are
                    ' turned back into markup. For example,
                    ' "&amp;lt;Row&amp;gt;&amp;#xD;&amp;#xA;" becomes "<Row>". An escaped ">" is
                    ' only restored when an escaped CR LF follows it.
                    xmlstrAddID = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsAddID), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")

                    If xmlstrAddID <> "" Then
                        ' A result of "1" means proof errors: strMsg(1) is XML whose rows hold
                        ' ERRORNO, CTRL and VALUE. Each row becomes a captioned message with its
                        ' VALUE appended. Element 0 is then forced to "0" so the next test records
                        ' the failure. A direct "0" also counts as a failure.
                        strMsg = objDAL.FuncIsValidIDProof(struniqueid, xmlstrAddID)
                        If strMsg(0) = "1" Then
                            dsXML = ObjTTdll.FnXMLToDS(strMsg(1), "")
                            ' An error table with no rows adds no message but still marks the
                            ' request failed.
                            For x = 0 To dsXML.Tables(0).Rows.Count - 1
                                Dim strProofMsg As String
                                strProofMsg = objxml.FnGetMsg(dsXML.Tables(0).Rows(x).Item("ERRORNO"), strlang, dsXML.Tables(0).Rows(x).Item("CTRL"), strkeyfield, _ScrXmlCaption)
                                strProofMsg = strProofMsg + " " + dsXML.Tables(0).Rows(x).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsXML.Tables(0).Rows(x).Item("ERRORNO"), "VALIDATION", strProofMsg, "")
                            Next
                            strMsg(0) = "0"
                            strMsg(1) = strerrmsg
                        End If
                        If strMsg(0) = "0" Then
                            strRes(0) = "0"
                        End If
                    End If
                    strkeyfield = ""
                    strkeycol = ""
                    strfldcapt = ""
                    strerror = ""
                    strkeyvalue = ""
                    Dim BusinessDate As Date
                    Dim DOB As Date
                    ' DOB and BusnsDate must convert to Date, otherwise the conversion exception
                    ' is rethrown.
                    DOB = ds.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                    BusinessDate = ds.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")

                    ' For ConstCode "17", intAgeFlag = 0 means the customer counts as 18 or older, and
                    ' that case is rejected with V261.
                    If ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then
                        ' DateDiff by month counts month boundaries and ignores days; 216 months
                        ' is 18 years. At exactly 216, the day decides. With DOB on day 15:
                        ' business day 15 or later gives 0, day 14 also gives 0, and day 10 gives
                        ' 1. More than 216 gives 0, fewer gives 1. For DOB on day 1, DOB.Day - 1
                        ' is 0, which never matches.
                        If DateDiff(DateInterval.Month, DOB, BusinessDate) >= 216 Then
                            If DateDiff(DateInterval.Month, DOB, BusinessDate) = 216 Then
                                If BusinessDate.Day >= DOB.Day Then
                                    intAgeFlag = 0
                                ElseIf BusinessDate.Day = DOB.Day - 1 Then
                                    intAgeFlag = 0
                                Else
                                    intAgeFlag = 1
                                End If
                            Else
                                intAgeFlag = 0
                            End If
                        Else
                            intAgeFlag = 1
                        End If
                        ' Message V261 is appended without a field caption parameter.
                        If intAgeFlag = 0 Then
                            strkeyfield = "CUS_tCusMst"
                            strkeycol = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                            strMsg(1) = strerrmsg
                            strRes(0) = "0"
                        End If

                    Else
                        Dim arrConst(2) As String
                        Dim StrConstId As String
                        StrConstId = ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                        ' Other constitution codes are checked by type; only element 1 of the DAL
                        ' result is read, and the age range applies only when it equals
                        ' "Individual".
                        arrConst = objDAL.FuncConstTypeValidation(struniqueid, StrConstId)
                        If arrConst(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If (DOB.AddYears(125) <= BusinessDate) Or (DOB.AddYears(18) > BusinessDate) Then
                                strkeyfield = "CUS_tCusMst"
                                strkeycol = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                strMsg(1) = strerrmsg
                                strRes(0) = "0"
                            End If
                        End If

                    End If

                    strkeyfield = ""
                    strkeycol = ""
                    strfldcapt = ""
                    strerror = ""
                    strkeyvalue = ""
                    ' IntroBrID is read even when the introducer is empty, so the column must be
                    ' present in the request.
                    strkeyvalue = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    Dim StrIntroBrId As String
                    StrIntroBrId = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                    strkeyfield = "CUS_tCusMst"
                    strkeycol = "IntroducerID"

                    If strkeyvalue <> "" Then
                        ' This check takes the introducer's branch as well; failure adds V048
                        ' rather than V002.
                        strMsg = objDAL.FuncIsValidIntroId(struniqueid, strkeyvalue, StrIntroBrId)
                        If strMsg(0) = "0" Then
                            strfldcapt = objxml.FnReadCaption(_ScrXmlCaption, strkeyfield, strkeycol)
                            strerror = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            Dim strPrgmMsg As String = objxml.FnAssgnMsgParam(strfldcapt, strerror)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strPrgmMsg, "")
                            strMsg(1) = strerrmsg
                            strRes(0) = "0"
                        End If
                    End If
                End If
                strkeyfield = ""
                strkeycol = ""
                strfldcapt = ""
                strerror = ""
                strkeyvalue = ""

                ' Transferred or regular staff flags (TS, RS) require a non-empty EmpId to pass
                ' the employee lookup; an empty EmpId is not checked.
                If ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                    strkeyvalue = ds.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                    If strkeyvalue <> "" Then
                        strkeyfield = "CUS_tCusMst"
                        strkeycol = "EmpId"

                        strMsg = objDAL.FuncIsValidEmpId(struniqueid, strkeyvalue)
                        If strMsg(0) = "0" Then
                            strfldcapt = objxml.FnReadCaption(_ScrXmlCaption, strkeyfield, strkeycol)
                            strerror = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strPrgmMsg As String = objxml.FnAssgnMsgParam(strfldcapt, strerror)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strPrgmMsg, "")
                            strMsg(1) = strerrmsg
                            strRes(0) = "0"
                        End If
                        strkeyfield = ""
                        strkeycol = ""
                        strfldcapt = ""
                        strerror = ""
                    End If
                End If
            End If

            ' Only a recorded failure keeps "0"; a Nothing left untouched becomes "-1".
            If strRes(0) = "0" Then
                strRes(0) = "0"
            Else
                strRes(0) = "-1"
            End If
            ' The caller reads the messages from this XML; strMsg is not returned.
            strRes(1) = objxml.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return strRes
        Catch ex As Exception
            ' Rethrows with the original stack; no cleanup or logging is done here.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Looks up the customer by branch and customer ID. A DAL result of "0" adds process message
    ''' V017, and the result array follows the same "0"/"-1" and XML layout as FnKeyvaldtn.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim ds As DataSet = New DataSet()
            Dim strRes(2), strMsg(2) As String
            objxml.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            Dim BrID As String
            Dim strKeyValue As String
            BrID = ds.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            ' DataSet table names match case-insensitively when no two differ only by case, so
            ' "Cus_tCusMst" finds the CUS_tCusMst table.
            strKeyValue = ds.Tables("Cus_tCusMst").Rows(0).Item("CusId")
            strMsg = objDAL.Fn_schkExists(strUniqueid, BrID, strKeyValue)
            If strMsg(0) = "0" Then
                strMsg(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strMsg(1) = strerrmsg
                strMsg(1) = objxml.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            End If
            ' Any DAL status other than "0", including Nothing, maps to "-1".
            If strMsg(0) = "0" Then
                strRes(0) = "0"
            Else
                strRes(0) = "-1"
            End If
            strRes(1) = objxml.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return strRes
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Looks for other records sharing the request's CheckSum, with cusid passed to the lookup.
    ''' Unlike the other functions it returns the DAL array itself: "0" with the serialized XML and
    ''' V091 when a match blocks the request, "-1" when nothing matched. With AllowOverride it
    ''' returns the lookup result unchanged.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim ds, dsResult As DataSet
            ds = New DataSet()
            dsResult = New DataSet()
            Dim strRes(2), strMsg(2) As String
            Dim StrCheckSum As String
            objxml.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            StrCheckSum = ds.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")
            strMsg = objDAL.FuncCUS_sSelCheckSum(strUniqueid, StrCheckSum, cusid)
            ' An empty result string means no match, so the function returns "-1".
            If strMsg(1) <> "" Then
                dsResult = ObjTTdll.FnXMLToDS(strMsg(1), "")
                If AllowOverride = False Then
                    ' A match is any row in the first result table; no tables or no rows both give
                    ' "-1".
                    If dsResult.Tables.Count > 0 Then
                        If dsResult.Tables(0).Rows.Count > 0 Then
                            strMsg(0) = "0"
                            ' This message is always read in en-US, whatever the user's language.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            strMsg(1) = strerrmsg
                            strMsg(1) = objxml.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                        Else
                            strMsg(0) = "-1"
                        End If
                    Else
                        strMsg(0) = "-1"
                    End If
                ElseIf AllowOverride = True Then
                    ' With override the caller gets the DAL status and the raw match XML, and no
                    ' message is added.
                    Return strMsg
                Else
                    strMsg(0) = "-1"
                End If
            Else
                strMsg(0) = "-1"
            End If
            Return strMsg
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Caption XML that FnReadCaption and FnGetMsg use to name fields in messages; without it the
    ''' captions come back empty.
    ''' </summary>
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
