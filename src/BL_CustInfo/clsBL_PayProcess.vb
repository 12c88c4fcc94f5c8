' Validates a customer-master request before it is saved, and checks for duplicate customers and
' matching checksums. Each public function takes the request XML and splits it through
' objxml.FuncGetXMLString into an entity collection and a DataSet of the screen tables. The entity
' collection holds the user, menu, language and operation tag. Each function then runs data-layer
' lookups on the fields and appends every failure to the shared strerrmsg message XML. FnKeyvaldtn
' and FnChkExists rebuild the XML with FuncSetXMLString and return it with a status where "0"
' marks a failure and "-1" a pass; FnChkSum returns the data-layer result array itself.
' ScrXmlSchema should be set before any call because it drives the parse, and ScrXmlCaption before
' FnKeyvaldtn because message captions are read from it.
Option Explicit On

Imports THEMEPROCBS.DAL_THEMEPROCBS.clsTHEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBS.DAL_SBAccounts
Imports THEMEPROCBS.THEMEPROCBSGEN.clsTHEMEPROCBSGEN

Namespace BL_CustInfo
    ''' <summary>
    ''' Request values such as the language, operation tag and message XML live in fields, so each
    ''' call overwrites what the previous call left, and concurrent calls on one instance would
    ''' share them.
    ''' </summary>
    Public Class clsBL_PayProcess
        Private objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
        Private objDAL As New WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
        Private objdalcom As New CUS.DAL.clsDAL_CusComFunctions
        Private P_CnStr As String
        ''' <summary>
        ''' Schema passed to every FuncGetXMLString call; assign it through ScrXmlSchema before
        ''' calling any function.
        ''' </summary>
        Private _ScrXmlSchema As String
        Private P_strType As String
        Private ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
        Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        ''' <summary>
        ''' Message XML built by FuncAppendMessage; it is handed to FuncGetXMLString at the start of
        ''' each function and then extended by every failed check, so it carries all messages of one
        ''' validation pass.
        ''' </summary>
        Private strerrmsg As String
        '***** ---Common Variables--- ******'
        Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Private strScreen As String
        Private strcrtdby As String
        Private strcrtddt As String
        Private intResult As Integer
        Private struniqueid As String
        ''' <summary>
        ''' Operation tag (evOprtnTag) of the current request; FnKeyvaldtn picks its checks by it:
        ''' N, M and V get the branch and customer-ID checks, and every other tag gets the field
        ''' checks.
        ''' </summary>
        Private mode As String
        Private ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Private strlang As String
        Private dsxml As DataSet
        Private strscreenxml As String
        Private intA As Integer
        ''' <summary>
        ''' Caption XML from which FnReadCaption and FnGetMsg take the field label shown in a
        ''' message.
        ''' </summary>
        Private _ScrXmlCaption As String
        Private strCrtdDtTime As String
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        ''' <summary>
        ''' Element 0 of the result is "0" if any check failed and "-1" otherwise, and element 1 is
        ''' the request XML re-serialised with all appended messages. Checks do not stop at the
        ''' first failure, so several messages may come back together. Any exception, for example a
        ''' missing table or an absent row 0, is rethrown unchanged.
        ''' </summary>
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            Try
                Dim dsxml As DataSet
                Dim strKeyValue, strMsgText, strOprBrId As String
                Dim strTblName, strCaption, strCtrlName As String
                Dim colEntity As Collection() = Nothing
                dsxml = New DataSet
                Dim strresult(2) As String
                Dim Arr(2) As String
                ' Fills colEntity and dsxml from the request; every later Tables(...).Rows(0) read
                ' assumes the named table arrived with at least one row.
                objxml.FuncGetXMLString(strxml, colEntity, dsxml, strerrmsg, _ScrXmlSchema)
                strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evMnuId")
                strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evUsrId")
                strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evLogDt")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evDateTime")
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evUsrBrwLang")
                mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evOprtnTag")


                ' Branch check for new, modify and view. FnIsValidBrId gets the customer's branch,
                ' the operator's branch from TBLCONTROL and the menu ID; a False result adds V025
                ' against the BrId caption.
                If mode = "N" Or mode = "M" Or mode = "V" Then


                    ' BrID is read from row 0 of CUS_tCusMst, so that table must be present in
                    ' every N, M or V request.
                    strKeyValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                    strTblName = "CUS_tCusMst"
                    strCtrlName = "BrId"


                    Dim objSAMCommon As New DAL_SAMCommon
                    Dim blnVal As Boolean


                    strOprBrId = dsxml.Tables("TBLCONTROL").Rows(0).Item("OprBrId")

                    blnVal = objSAMCommon.FnIsValidBrId(struniqueid, strKeyValue, strOprBrId, strScreen)

                    If Not blnVal Then

                        strCaption = FnReadCaption(_ScrXmlCaption, strTblName, strCtrlName)
                        strMsgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        Dim StrXMLMessage As String
                        StrXMLMessage = FnAssgnMsgParam(strCaption, strMsgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", StrXMLMessage, "")
                        strresult(1) = strerrmsg
                        ' Arr(0) is the failure flag for the whole call; nothing sets it back, so
                        ' any one failed check makes the result "0".
                        Arr(0) = "0"
                    End If
                    strTblName = ""
                    strCtrlName = ""
                    strCaption = ""
                    strMsgText = ""
                End If

                ' Modify and view also need an accepted customer ID. FunCusIDChk's array replaces
                ' strresult, and a "0" in its element 0 raises V025 on CusID.
                If mode = "M" Or mode = "V" Then
                    Dim objCusID As Object
                    objCusID = dsxml.Tables("CUS_tCusMst").Rows(0).Item("CusID")

                    strTblName = "CUS_tCusMst"
                    strCtrlName = "CusID"
                    strresult = objDAL.FunCusIDChk(struniqueid, CStr(objCusID))
                    If strresult(0) = "0" Then
                        strCaption = FnReadCaption(_ScrXmlCaption, strTblName, strCtrlName)
                        strMsgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        Dim StrXMLMessage As String
                        StrXMLMessage = FnAssgnMsgParam(strCaption, strMsgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", StrXMLMessage, "")
                        strresult(1) = strerrmsg
                        Arr(0) = "0"
                    End If
                End If

                strKeyValue = ""

                ' Every tag other than N, M and V runs the field checks, including NC, MC and GC,
                ' which are handled further down. An empty Address in TBLCONTROL gives V001. The
                ' lookups below run only when their field is non-empty, so blank optional fields
                ' pass.
                If mode <> "N" And mode <> "M" And mode <> "V" Then

                    strKeyValue = ""
                    strTblName = "TBLCONTROL"
                    strCtrlName = "Address"

                    If dsxml.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                        strCaption = FnReadCaption(_ScrXmlCaption, strTblName, strCtrlName)
                        strMsgText = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                        Dim StrXMLMessage As String
                        StrXMLMessage = FnAssgnMsgParam(strCaption, strMsgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", StrXMLMessage, "")
                        strresult(1) = strerrmsg
                        Arr(0) = "0"
                    End If

                    ' The constitution code is looked up with FuncIsValidConstitution; "0" in
                    ' element 0 adds V002.
                    strKeyValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                    strTblName = "CUS_tCusMst"
                    strCtrlName = "ConstCode"
                    If strKeyValue <> "" Then
                        strresult = objdalcom.FuncIsValidConstitution(struniqueid, strKeyValue)
                        If strresult(0) = "0" Then
                            strCaption = FnReadCaption(_ScrXmlCaption, strTblName, strCtrlName)
                            strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim StrXMLMessage As String
                            StrXMLMessage = FnAssgnMsgParam(strCaption, strMsgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrXMLMessage, "")
                            strresult(1) = strerrmsg
                            Arr(0) = "0"
                        End If
                    End If

                    ' Only a "Member" customer reads CUS_tShrAcctMst, so that table is needed only
                    ' in this branch. Its constituent and product are checked separately, and each
                    ' failure adds its own V002.
                    If dsxml.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then

                        ' Working variables are cleared between checks; each check sets the ones
                        ' it needs before using them.
                        strTblName = ""
                        strCtrlName = ""
                        strCaption = ""
                        strKeyValue = ""
                        strMsgText = ""

                        strKeyValue = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                        strTblName = "CUS_tShrAcctMst"
                        strCtrlName = "Constituent"
                        If strKeyValue <> "" Then
                            strresult = objdalcom.FuncIsValidConstituent(struniqueid, strKeyValue)
                            If strresult(0) = "0" Then
                                strCaption = FnReadCaption(_ScrXmlCaption, strTblName, strCtrlName)
                                strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim StrXMLMessage As String
                                StrXMLMessage = FnAssgnMsgParam(strCaption, strMsgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrXMLMessage, "")
                                strresult(1) = strerrmsg
                                Arr(0) = "0"
                            End If
                        End If

                        strTblName = ""
                        strCtrlName = ""
                        strCaption = ""
                        strKeyValue = ""
                        strMsgText = ""

                        strKeyValue = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                        strTblName = "CUS_tShrAcctMst"
                        strCtrlName = "PrdID"
                        If strKeyValue <> "" Then

                            strresult = objDAL.FuncIsValidProduct(struniqueid, strKeyValue)

                            If strresult(0) = "0" Then
                                strCaption = FnReadCaption(_ScrXmlCaption, strTblName, strCtrlName)
                                strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim StrXMLMessage As String
                                StrXMLMessage = FnAssgnMsgParam(strCaption, strMsgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrXMLMessage, "")
                                strresult(1) = strerrmsg
                                Arr(0) = "0"
                            End If

                        End If

                    End If

                    strTblName = ""
                    strCtrlName = ""
                    strCaption = ""
                    strKeyValue = ""
                    strMsgText = ""

                    ' The introducer is first checked as an existing customer ID. In NC, MC and GC
                    ' it is checked again below together with IntroBrID, so one introducer can
                    ' produce both V002 and V048.
                    strKeyValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    strTblName = "CUS_tCusMst"
                    strCtrlName = "IntroducerID"
                    If strKeyValue <> "" Then
                        strresult = objdalcom.FuncIsValidCusID(struniqueid, strKeyValue)
                        If strresult(0) = "0" Then
                            strCaption = FnReadCaption(_ScrXmlCaption, strTblName, strCtrlName)
                            strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim StrXMLMessage As String
                            StrXMLMessage = FnAssgnMsgParam(strCaption, strMsgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrXMLMessage, "")
                            strresult(1) = strerrmsg
                            Arr(0) = "0"
                        End If
                    End If

                    ' NC, MC and GC add the ID-proof, age and introducer-branch checks.
                    If mode = "NC" Or mode = "MC" Or mode = "GC" Then

                        Dim dsIdProof, dsIdProofErr As DataSet
                        Dim strIdProofXml As String

                        dsIdProof = New DataSet
                        dsIdProofErr = New DataSet


                        ' CUS_tMemTypes is the table name passed to FnGetMsg for every ID-proof
                        ' error; that path does not use strCaption.
                        strTblName = "CUS_tMemTypes"
                        strCtrlName = "IdShrtDescr"


                        strIdProofXml = dsxml.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")

                        ' The round trip through a DataSet normalises the grid XML before the
                        ' entity replacements below; an empty result skips the ID-proof check
                        ' entirely.
                        dsIdProof = ObjTTdll.FnXMLToDS(strIdProofXml, "")
                        ' The grid XML is re-serialised, and its escaped markup is turned back
                        ' into real tags. Single-level entities are replaced first, then
                        ' double-encoded quote, less-than and greater-than. The last replacement
                        ' also drops a CR LF that follows an encoded ">", so
                        ' "&amp;gt;&amp;#xD;&amp;#xA;" becomes ">".
                        strIdProofXml = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIdProof), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")

                        If Not strIdProofXml = "" Then

                            strresult = objDAL.FuncIsValidIDProof(struniqueid, strIdProofXml)

                            ' This call reports the other way round from the other lookups: "1"
                            ' means errors were found. Element 1 is then a table of rows with
                            ' ERRORNO, CTRL and VALUE columns.
                            If strresult(0) = "1" Then

                                dsIdProofErr = ObjTTdll.FnXMLToDS(strresult(1), "")

                                For i As Integer = 0 To dsIdProofErr.Tables(0).Rows.Count - 1

                                    Dim StrXMLMessage As String
                                    ' Each error row becomes its own message: FnGetMsg gives the
                                    ' text for that error number and control, and the row's VALUE
                                    ' is appended after a space.
                                    StrXMLMessage = objxml.FnGetMsg(CStr(dsIdProofErr.Tables(0).Rows(i).Item("ERRORNO")), strlang, CStr(dsIdProofErr.Tables(0).Rows(i).Item("CTRL")), strTblName, _ScrXmlCaption)

                                    StrXMLMessage = StrXMLMessage + " " + dsIdProofErr.Tables(0).Rows(i).Item("VALUE")
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, CStr(dsIdProofErr.Tables(0).Rows(i).Item("ERRORNO")), "VALIDATION", StrXMLMessage, "")
                                Next

                                ' Converts to the usual failure code so the test just below sets
                                ' Arr(0); a direct "0" from FuncIsValidIDProof also counts as a
                                ' failure there.
                                strresult(0) = "0"
                                strresult(1) = strerrmsg
                            End If

                            If strresult(0) = "0" Then
                                Arr(0) = "0"
                            End If

                        End If
                        strTblName = ""
                        strCtrlName = ""
                        strCaption = ""
                        strKeyValue = ""
                        strMsgText = ""


                        Dim dtDOB As Date
                        Dim dtBusnsDate As Date
                        Dim intUnder18 As Integer

                        ' Both dates are converted from the row values by late binding; a blank or
                        ' non-date DOB or BusnsDate raises an exception that is rethrown.
                        dtDOB = dsxml.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                        dtBusnsDate = dsxml.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")


                        ' Constitution code 17 uses a month count. DateDiff in months counts
                        ' calendar-month boundaries and ignores the day, so 216 is eighteen years
                        ' by month alone, and only the exact-216 case compares days.
                        If dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then

                            If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) >= 216 Then

                                If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) = 216 Then


                                    ' Within the 216th month, a business day on or after the birth
                                    ' day, or exactly one day before it, gives 0. For a birth day
                                    ' of 15, business days 15 or 14 give 0 and day 10 gives 1.
                                    If dtBusnsDate.Day >= dtDOB.Day Then
                                        intUnder18 = 0
                                    ElseIf dtBusnsDate.Day = dtDOB.Day - 1 Then
                                        intUnder18 = 0
                                    Else
                                        intUnder18 = 1
                                    End If
                                Else
                                    intUnder18 = 0
                                End If
                            Else
                                intUnder18 = 1
                            End If


                            ' V261 is appended when intUnder18 is 0, that is when the count is
                            ' over 216 months or meets the day rule above; 215 months or fewer
                            ' leave it at 1 and add nothing.
                            If intUnder18 = 0 Then

                                strTblName = "CUS_tCusMst"
                                strCtrlName = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                strresult(1) = strerrmsg
                                Arr(0) = "0"
                            End If
                        Else

                            Dim strtypearray(2) As String
                            Dim strConstCode As String

                            strConstCode = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")

                            ' For any other code, element 1 of FuncConstTypeValidation's array
                            ' names the constitution type, and only "Individual" gets the AddYears
                            ' age range below.
                            strtypearray = objDAL.FuncConstTypeValidation(struniqueid, strConstCode)

                            If strtypearray(1) = "Individual" Then

                                ' Age in completed years at the business date: under 18, or 125 and over, fails.
                                If dtDOB.AddYears(125) <= dtBusnsDate Or dtDOB.AddYears(18) > dtBusnsDate Then
                                    ' If the eighteenth birthday falls one day after the business
                                    ' date, AddYears(18) is later than BusnsDate and V261 is
                                    ' added; on the birthday itself the check passes.
                                    strTblName = "CUS_tCusMst"
                                    strCtrlName = "DOB"
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                    strresult(1) = strerrmsg
                                    Arr(0) = "0"
                                End If

                            End If

                        End If

                        strTblName = ""
                        strCtrlName = ""
                        strCaption = ""
                        strKeyValue = ""
                        strMsgText = ""

                        Dim strIntroBrId As String

                        strKeyValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                        strIntroBrId = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")

                        strTblName = "CUS_tCusMst"
                        strCtrlName = "IntroducerID"
                        If strKeyValue <> "" Then
                            ' FuncIsValidIntroId checks the introducer against its branch
                            ' IntroBrID; "0" adds V048.
                            strresult = objDAL.FuncIsValidIntroId(struniqueid, strKeyValue, strIntroBrId)
                            If strresult(0) = "0" Then
                                strCaption = FnReadCaption(_ScrXmlCaption, strTblName, strCtrlName)
                                strMsgText = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                                Dim StrXMLMessage As String
                                StrXMLMessage = FnAssgnMsgParam(strCaption, strMsgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", StrXMLMessage, "")
                                strresult(1) = strerrmsg
                                Arr(0) = "0"
                            End If
                        End If
                    End If

                    strTblName = ""
                    strCtrlName = ""
                    strCaption = ""
                    strKeyValue = ""
                    strMsgText = ""

                    ' Staff types TS and RS are checked for a valid employee ID; an empty EmpId
                    ' skips the lookup rather than failing.
                    If dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                        strKeyValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                        If strKeyValue <> "" Then
                            strTblName = "CUS_tCusMst"
                            strCtrlName = "EmpId"
                            strresult = objDAL.FuncIsValidEmpId(struniqueid, strKeyValue)
                            If strresult(0) = "0" Then
                                strCaption = FnReadCaption(_ScrXmlCaption, strTblName, strCtrlName)
                                strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim StrXMLMessage As String
                                StrXMLMessage = FnAssgnMsgParam(strCaption, strMsgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrXMLMessage, "")
                                strresult(1) = strerrmsg
                                Arr(0) = "0"
                            End If
                            strTblName = ""
                            strCtrlName = ""
                            strCaption = ""
                            strMsgText = ""
                        End If
                    End If
                End If

                ' Turns the flag into the returned status: "0" stays, and anything else, including
                ' an element never set, becomes "-1".
                If Arr(0) = "0" Then
                    Arr(0) = "0"
                Else
                    Arr(0) = "-1"
                End If
                ' Messages reach the caller only inside this rebuilt XML, made from colEntity,
                ' dsxml and strerrmsg.
                Arr(1) = objxml.FuncSetXMLString(colEntity, dsxml, strerrmsg)
                Return Arr
            Catch
                Throw
            End Try
        End Function


        ''' <summary>
        ''' Duplicate check: Fn_schkExists is given the branch and customer ID from the request. A
        ''' "0" from it adds the V017 PROCESS message and the function returns "0", otherwise "-1",
        ''' with the rebuilt XML in element 1 either way.
        ''' </summary>
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
            Try
                Dim dsxml As DataSet
                Dim strBrID, strCusId As String
                Dim colEntity As Collection() = Nothing
                dsxml = New DataSet
                Dim strresult(2), Arr(2) As String
                objxml.FuncGetXMLString(strxml, colEntity, dsxml, strerrmsg, _ScrXmlSchema)
                strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evMnuId")
                strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evUsrId")
                strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evLogDt")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evDateTime")
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evUsrBrwLang")
                mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colEntity, "evOprtnTag")
                strBrID = dsxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                ' This table name differs from the one read just above only in case; DataSet table
                ' lookup falls back to a case-insensitive match when no exact name exists.
                strCusId = dsxml.Tables("Cus_tCusMst").Rows(0).Item("CusId")
                strresult = objDAL.Fn_schkExists(strUniqueid, strBrID, strCusId)
                If strresult(0) = "0" Then
                    strresult(0) = "0"
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                    strresult(1) = strerrmsg
                    strresult(1) = objxml.FuncSetXMLString(colEntity, dsxml, strerrmsg)
                End If

                If strresult(0) = "0" Then
                    Arr(0) = "0"
                Else
                    Arr(0) = "-1"
                End If
                ' Element 1 is rebuilt here in every case, so the XML placed in strresult(1) above
                ' does not reach the caller.
                Arr(1) = objxml.FuncSetXMLString(colEntity, dsxml, strerrmsg)
                Return Arr
            Catch
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Checksum match: FuncCUS_sSelCheckSum gets the request's CheckSum and the cusid argument,
        ''' and its element 1, when non-empty, holds XML of matching records. Unlike the other
        ''' functions this one returns strresult itself. Its element 1 is then either the rebuilt
        ''' request XML with V091 or the raw data-layer XML.
        ''' </summary>
        Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
            Try
                Dim dsxml As DataSet
                Dim strChkSum As String
                Dim colEntity As Collection() = Nothing
                dsxml = New DataSet
                Dim dsSum As New DataSet
                Dim strresult(2), Arr(2) As String
                ' Only the dataset is used here; the entity values such as the language are not
                ' read, so the V091 text below is always taken in en-US.
                objxml.FuncGetXMLString(strxml, colEntity, dsxml, strerrmsg, _ScrXmlSchema)

                strChkSum = dsxml.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")
                strresult = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strChkSum, cusid)
                If Not strresult(1) = "" Then
                    dsSum = ObjTTdll.FnXMLToDS(strresult(1), "")
                    ' Without override, at least one row in the first returned table blocks the
                    ' request with V091 in the BREXCEPTIONS category and a "0" status; no table or
                    ' no rows gives "-1".
                    If AllowOverride = False Then
                        If dsSum.Tables.Count > 0 Then
                            If dsSum.Tables(0).Rows.Count > 0 Then
                                strresult(0) = "0"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                                strresult(1) = strerrmsg
                                strresult(1) = objxml.FuncSetXMLString(colEntity, dsxml, strerrmsg)
                            Else
                                strresult(0) = "-1"
                            End If
                        Else
                            strresult(0) = "-1"
                        End If

                    Else
                        ' With override the data-layer array is returned as it came, status and
                        ' XML included, and no message is added.
                        If AllowOverride = True Then
                            Return strresult
                        Else
                            strresult(0) = "-1"
                        End If
                    End If
                Else
                    ' An empty element 1 means no checksum match and returns "-1".
                    strresult(0) = "-1"
                End If
                Return strresult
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
