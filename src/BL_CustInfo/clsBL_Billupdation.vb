' Validates the customer-master data posted from a screen as XML, then sends the same XML back
' with any validation messages added. Each public function follows the same steps. It parses the
' request into a transaction-control collection and a DataSet, using the schema in ScrXmlSchema.
' It runs checks through the data-access objects and appends each failure to the shared message
' string strerrmsg. It then rebuilds the XML with FuncSetXMLString. The ScrXmlSchema and
' ScrXmlCaption properties should be set before any function is called, because parsing and
' caption lookup read them. A first array element of "0" reports failure and "-1" reports success.
Imports System.Xml
Imports THEMEPROCBSFRW
Imports THEMEPROCBS.DAL_THEMEPROCBS

Namespace BL_CustInfo
''' <summary>
''' One instance holds the parsed request context in fields, so each call overwrites the values left
''' by the previous call.
''' </summary>
Public Class clsBL_Billupdation
    Dim objErr As New FRW.TTErrorHandler.ErrorHandler
    Dim objDAL As New DAL_CustInfo.clsDAL_CustomerMaster
    Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    Private P_CnStr As String
    Private _ScrXmlSchema As String
    Private P_strType As String
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Holds the validation messages built up by FuncAppendMessage. Every check appends to it, and
    ''' it is serialized into the returned XML.
    ''' </summary>
    Dim strerrmsg As String
    Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    ''' <summary>
    ''' Operation tag taken from the transaction control (evOprtnTag). FnKeyvaldtn uses it to pick
    ''' which group of checks runs.
    ''' </summary>
    Dim mode As String
    Dim ObjTTdll As New FRW.TTDeveloper.StrManip
    Dim strlang As String
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    ''' <summary>
    ''' Caption XML that FnReadCaption and FnGetMsg use to put field captions into messages. It is
    ''' set through ScrXmlCaption.
    ''' </summary>
    Private _ScrXmlCaption As String
    Dim strCrtdDtTime As String
    ''' <summary>
    ''' Schema passed to FuncGetXMLString whenever a request is parsed.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs the key-field checks chosen by the operation mode. Modes N, M and V check the branch,
    ''' and M and V also check the customer ID. Any other mode checks address, constitution, member
    ''' share details, introducer and staff fields. Modes NC, MC and GC add ID-proof and age checks.
    ''' It returns element 0 as "0" if any check failed, otherwise "-1", and element 1 as the
    ''' response XML.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try

            Dim objTxnCtrl As Collection()
            Dim ds As New DataSet
            Dim strFieldValue As String
            Dim strMsg As String
            Dim strerrorfield As String
            Dim strerrtable As String
            ' strArr takes the result of each DAL call, where element 0 of "0" means invalid. It
            ' is reassigned by each call and is not returned.
            Dim strArr(2) As String
            ' strArrNo is the returned array. Its element 0 is set to "0" as soon as any check
            ' fails and is never reset inside this function.
            Dim strArrNo(2) As String
            Dim strCaption As String

            '------ Retrieve the XMl values into the dataset from the xml string

            objxml.FuncGetXMLString(strxml, objTxnCtrl, ds, strerrmsg, _ScrXmlSchema)

            'Fetch the commonly used values from the txn. The multi row control rows will have to be fetched only in their respective handling routines.
            '-- This is  how you will get the txn control values
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evMnuId")
            ' Of these transaction values, only the screen id, language and mode are read later in
            ' this function.
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evOprtnTag")
            ' Branch check for the new, modify and view modes. The posted branch is validated
            ' against the operator's branch for this screen.
            If mode = "N" Or mode = "M" Or mode = "V" Then
                strFieldValue = CType(ds.Tables("CUS_tCusMst").Rows(0).Item("BrID"), String)
                strerrtable = "CUS_tCusMst"
                strerrorfield = "BrId"

                Dim objSAMCom As DAL_SAMCommon
                objSAMCom = New DAL_SAMCommon
                Dim strBrdSCusId As String
                Dim blnValid As Boolean
                Dim strOprBrId As String

                ' The operator's branch comes from the first row of the control table TBLCONTROL,
                ' not from the customer row.
                strOprBrId = CType(ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId"), String)
                blnValid = objSAMCom.FnIsValidBrId(struniqueid, strFieldValue, strOprBrId, strScreen)
                If blnValid = False Then
                    strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strerrtable, strerrorfield)
                    strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    ' FnAssgnMsgParam inserts the field caption into the V025 resource text before
                    ' the message is appended.
                    strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsg)
                    strArr(1) = strerrmsg
                    strArrNo(0) = "0"
                End If
                ' Clears the per-check context so the next check cannot pick up a stale table,
                ' field or caption.
                strerrtable = ""
                strerrorfield = ""
                strCaption = ""
                strMsg = ""
            End If
            ' Modify and view need an existing customer, so the posted CusID is checked through
            ' FunCusIDChk. A failure reuses message V025.
            If mode = "M" Or mode = "V" Then
                Dim cusid As Object
                cusid = ds.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                strerrtable = "CUS_tCusMst"
                strerrorfield = "CusID"
                strArr = objDAL.FunCusIDChk(struniqueid, cusid)
                If strArr(0) = "0" Then
                    strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strerrtable, strerrorfield)
                    strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsg)
                    strArr(1) = strerrmsg
                    strArrNo(0) = "0"
                End If
            End If
            strFieldValue = ""
            ' Full field validation runs for every other mode, including the NC, MC and GC modes
            ' handled further down.
            If mode <> "N" And mode <> "M" And mode <> "V" Then

                strFieldValue = ""
                strerrtable = "TBLCONTROL"
                strerrorfield = "Address"
                ' The address is read from the control table, and an empty string raises V001 for
                ' that caption.
                If ds.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                    strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strerrtable, strerrorfield)
                    strMsg = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg))
                    strArr(1) = strerrmsg
                    strArrNo(0) = "0"
                End If
                ' The constitution code is optional. It is validated through
                ' FuncIsValidConstitution only when it is non-empty, and a failure raises V002.
                strFieldValue = CType(ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode"), String)
                strerrtable = "CUS_tCusMst"
                strerrorfield = "ConstCode"
                If strFieldValue <> "" Then
                    strArr = objdalcom.FuncIsValidConstitution(struniqueid, strFieldValue)
                    If strArr(0) = "0" Then
                        strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strerrtable, strerrorfield)
                        strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg)
                        strArr(1) = strerrmsg
                        strArrNo(0) = "0"
                    End If
                End If
                ' Only customers of type "Member" have a share-account row. Its constituent and
                ' product are checked here, and each empty value is skipped.
                If ds.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then
                    strerrtable = ""
                    strerrorfield = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""
                    strFieldValue = CType(ds.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent"), String)
                    strerrtable = "CUS_tShrAcctMst"
                    strerrorfield = "Constituent"
                    If strFieldValue <> "" Then
                        strArr = objdalcom.FuncIsValidConstituent(struniqueid, strFieldValue)
                        If strArr(0) = "0" Then
                            strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strerrtable, strerrorfield)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg)
                            strArr(1) = strerrmsg
                            strArrNo(0) = "0"
                        End If
                    End If
                    strerrtable = ""
                    strerrorfield = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""
                    strFieldValue = CType(ds.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID"), String)
                    strerrtable = "CUS_tShrAcctMst"
                    strerrorfield = "PrdID"
                    If strFieldValue <> "" Then
                        strArr = objDAL.FuncIsValidProduct(struniqueid, strFieldValue)
                        If strArr(0) = "0" Then
                            strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strerrtable, strerrorfield)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg)
                            strArr(1) = strerrmsg
                            strArrNo(0) = "0"
                        End If
                    End If

                End If
                strerrtable = ""
                strerrorfield = ""
                strCaption = ""
                strMsg = ""
                strFieldValue = ""

                ' The introducer is first checked as an existing customer ID. The NC, MC and GC
                ' modes check it again below together with the introducer's branch.
                strFieldValue = CType(ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID"), String)
                strerrtable = "CUS_tCusMst"
                strerrorfield = "IntroducerID"
                If strFieldValue <> "" Then
                    strArr = objdalcom.FuncIsValidCusID(struniqueid, strFieldValue)
                    If strArr(0) = "0" Then
                        strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strerrtable, strerrorfield)
                        strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg)
                        strArr(1) = strerrmsg
                        strArrNo(0) = "0"
                    End If
                End If

                ' ID proof, age and introducer-branch checks apply only to the NC, MC and GC
                ' modes.
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                    Dim strGrid As String
                    Dim dsIdProof As DataSet
                    Dim dsIdProofErr As DataSet
                    dsIdProof = New DataSet
                    dsIdProofErr = New DataSet
                    strerrtable = "CUS_tMemTypes"
                    strerrorfield = "IdShrtDescr"
                    ' The ID-proof grid arrives as an XML string inside one column of the first
                    ' CUS_tMemTypes row.
                    strGrid = ds.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                    dsIdProof = ObjTTdll.FnXMLToDS(strGrid)

                    ' Round-trips the grid through a DataSet and then reverses the escaping of
                    ' entity-encoded markup. The DAL receives literal angle brackets and quotes,
                    ' and encoded line breaks after a closing bracket are dropped.
                    strGrid = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIdProof), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")

                    If strGrid <> "" Then
                        ' For this call the return convention is inverted: element 0 of "1" means
                        ' errors were found, and element 1 then carries an error table as XML.
                        strArr = objDAL.FuncIsValidIDProof(struniqueid, strGrid)
                        If strArr(0) = "1" Then
                            dsIdProofErr = ObjTTdll.FnXMLToDS(strArr(1))
                            Dim iCount As Integer
                            For iCount = 0 To dsIdProofErr.Tables(0).Rows.Count - 1
                                ' Each error row supplies ERRORNO, CTRL and VALUE. The message is
                                ' built from the error number and control caption, and the
                                ' offending value is appended after a space.
                                strMsg = objxml.FnGetMsg(CStr(dsIdProofErr.Tables(0).Rows(iCount).Item("ERRORNO")), strlang, dsIdProofErr.Tables(0).Rows(iCount).Item("CTRL"), strerrtable, _ScrXmlCaption)
                                strMsg = strMsg + " " + dsIdProofErr.Tables(0).Rows(iCount).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, CStr(dsIdProofErr.Tables(0).Rows(iCount).Item("ERRORNO")), "VALIDATION", strMsg)
                            Next
                            ' Sets element 0 to the usual failure flag "0" so the shared check
                            ' below marks the result as failed.
                            strArr(0) = "0"
                            strArr(1) = strerrmsg
                        End If

                        ' Also catches a direct "0" from the DAL, which marks failure without
                        ' adding any message.
                        If strArr(0) = "0" Then
                            strArrNo(0) = "0"
                        End If
                    End If
                    strerrtable = ""
                    strerrorfield = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""

                    Dim dob As Date
                    Dim busnsdt As Date
                    Dim chkdt As Integer

                    ' Both dates are converted with CDate, so a blank or unparsable DOB or
                    ' business date throws, and the exception is rethrown to the caller.
                    dob = CDate(ds.Tables("CUS_tCusMst").Rows(0).Item("DOB"))
                    busnsdt = CDate(ds.Tables("TBLCONTROL").Rows(0).Item("BusnsDate"))
                    ' Constitution code "17" gets its own age rule. The DOB error V261 is raised
                    ' when the customer has reached 18 years, counted as 216 months, by the
                    ' business date.
                    If ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then
                        ' DateDiff by month counts only calendar-month boundaries and ignores the
                        ' day. The exact-216 case is therefore settled by comparing days of the
                        ' month.
                        If DateDiff(DateInterval.Month, dob, busnsdt) >= 216 Then
                            ' Worked example: with a DOB on day 15, a 216-month difference and a
                            ' business date on day 14, the day-before branch sets chkdt to 0 and
                            ' the error is raised. On day 13 chkdt is 1 and the customer passes.
                            If DateDiff(DateInterval.Month, dob, busnsdt) = 216 Then
                                If busnsdt.Day >= dob.Day Then
                                    chkdt = 0
                                ElseIf busnsdt.Day = dob.Day - 1 Then
                                    chkdt = 0
                                Else
                                    chkdt = 1
                                End If
                            Else
                                chkdt = 0
                            End If
                        Else
                            chkdt = 1
                        End If
                        ' chkdt 0 means the age limit was reached, so the DOB is rejected with
                        ' V261.
                        If chkdt = 0 Then
                            strerrtable = "CUS_tCusMst"
                            strerrorfield = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                            strArr(1) = strerrmsg
                            strArrNo(0) = "0"
                        End If

                    Else
                        Dim strConstType(2) As String
                        Dim strConstCode As String
                        Dim chkdt1 As Integer
                        strConstCode = CType(ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode"), String)
                        ' For other codes, FuncConstTypeValidation looks up the constitution type.
                        ' Element 1 of the result carries the type name, and only "Individual"
                        ' gets the age-range check.
                        strConstType = objDAL.FuncConstTypeValidation(struniqueid, strConstCode)
                        If strConstType(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If dob.AddYears(125) <= busnsdt Or dob.AddYears(18) > busnsdt Then
                                strerrtable = "CUS_tCusMst"
                                strerrorfield = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                                strArr(1) = strerrmsg
                                strArrNo(0) = "0"
                            End If
                        End If
                    End If
                    strerrtable = ""
                    strerrorfield = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""
                    ' Second introducer check, which validates the introducer ID together with
                    ' IntroBrID. A failure raises V048 instead of V002.
                    strFieldValue = CType(ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID"), String)
                    Dim strIntroBrID As String
                    strIntroBrID = CType(ds.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID"), String)
                    strerrtable = "CUS_tCusMst"
                    strerrorfield = "IntroducerID"
                    If strFieldValue <> "" Then
                        strArr = objDAL.FuncIsValidIntroId(struniqueid, strFieldValue, strIntroBrID)
                        If strArr(0) = "0" Then
                            strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strerrtable, strerrorfield)
                            strMsg = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strMsg)
                            strArr(1) = strerrmsg
                            strArrNo(0) = "0"
                        End If
                    End If
                End If
                strerrtable = ""
                strerrorfield = ""
                strCaption = ""
                strMsg = ""
                strFieldValue = ""
                ' An employee ID is required to be valid only when WhetherStaff is "TS" or "RS",
                ' and an empty EmpId skips the check.
                If ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                    strFieldValue = CType(ds.Tables("CUS_tCusMst").Rows(0).Item("EmpId"), String)
                    If strFieldValue <> "" Then
                        strerrtable = "CUS_tCusMst"
                        strerrorfield = "EmpId"
                        strArr = objDAL.FuncIsValidEmpId(struniqueid, strFieldValue)
                        If strArr(0) = "0" Then
                            strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strerrtable, strerrorfield)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg)
                            strArr(1) = strerrmsg
                            strArrNo(0) = "0"
                        End If
                        strerrtable = ""
                        strerrorfield = ""
                        strCaption = ""
                        strMsg = ""
                    End If
                End If
            End If
            ' Any value other than "0" in element 0, including an unset one, becomes the success
            ' flag "-1".
            If strArrNo(0) = "0" Then
                strArrNo(0) = "0"
            Else
                strArrNo(0) = "-1"
            End If
            'Fill the xml string from the Run time data set after modifications in the business logic.
            'In this case do not pass output xml string
            strArrNo(1) = objxml.FuncSetXMLString(objTxnCtrl, ds, strerrmsg)

            ' Element 1 is the request XML rebuilt from the DataSet with all appended messages,
            ' returned even when every check passed.
            Return strArrNo
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks through Fn_schkExists whether the posted branch and customer pair is acceptable. It
    ''' returns "0" with message V017 when the DAL reports "0", otherwise "-1", and element 1 always
    ''' holds the rebuilt XML.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ds As New DataSet
            Dim objTxnCtrl As Collection()
            Dim objBL As BL_CustInfo.clsBL_Billupdation
            Dim strAccval As String
            Dim strArrNo() As String
            Dim strArr() As String
            Dim strMsg As String
            Dim Bool As Boolean
            ReDim strArrNo(2)
            ReDim strArr(2)
            '------ Retrieve the XMl values into the dataset from the xml string
            objxml.FuncGetXMLString(strxml, objTxnCtrl, ds, strerrmsg, _ScrXmlSchema)

            'Fetch the commonly used values from the txn. The multi row control rows will have to be fetched only in their respective handling routines.
            '-- This is  how you will get the txn control values
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(objTxnCtrl, "evOprtnTag")
            Dim brid, cusid As String
            brid = CType(ds.Tables("CUS_tCusMst").Rows(0).Item("BrID"), String)
            ' The table name differs from "CUS_tCusMst" only in letter case. DataSet table lookup
            ' is case-insensitive when just one table matches, so the same table is read.
            cusid = CType(ds.Tables("Cus_tCusMst").Rows(0).Item("CusId"), String)
            strArr = objDAL.Fn_schkExists(strUniqueid, brid, cusid)
            If strArr(0) = "0" Then
                strArr(0) = "0"
                ' V017 is appended under the PROCESS category rather than VALIDATION, and its text
                ' uses the language from the transaction control.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"))
                strArr(1) = strerrmsg
                strArr(1) = objxml.FuncSetXMLString(objTxnCtrl, ds, strerrmsg)
            End If
            ' Maps the DAL flag to this class's convention: "0" for failure and anything else to
            ' "-1".
            If strArr(0) = "0" Then
                strArrNo(0) = "0"
            Else
                strArrNo(0) = "-1"
            End If
            ' The XML is rebuilt here regardless of outcome, so strerrmsg content from this call
            ' is included either way.
            strArrNo(1) = objxml.FuncSetXMLString(objTxnCtrl, ds, strerrmsg)
            Return strArrNo
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks whether the posted CheckSum value is already recorded for another customer, through
    ''' FuncCUS_sSelCheckSum with cusid. Unlike the other functions, it returns the DAL array itself
    ''' instead of a separate result array.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim ds, dsChksum As New DataSet
            Dim objTxnCtrl As Collection()
            Dim objBL As BL_CustInfo.clsBL_Billupdation
            Dim strAccval As String
            Dim strArrNo() As String
            Dim strArr() As String
            Dim strMsg As String
            Dim Bool As Boolean
            ReDim strArrNo(2)
            ReDim strArr(2)
            '------ Retrieve the XMl values into the dataset from the xml string
            objxml.FuncGetXMLString(strxml, objTxnCtrl, ds, strerrmsg, _ScrXmlSchema)

            ' The transaction control is parsed but not read here, so strlang keeps whatever value
            ' an earlier call left in it.
            strAccval = CType(ds.Tables("CUS_tCusMst").Rows(0).Item("CheckSum"), String)
            strArr = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strAccval, cusid)
            ' An empty element 1 from the DAL means no matching rows, and the result is marked
            ' "-1".
            If strArr(1) <> "" Then
                dsChksum = ObjTTdll.FnXMLToDS(strArr(1))
                ' Without override, any row in the first returned table is treated as a duplicate.
                ' It produces business-rule exception V091, and element 1 becomes the rebuilt XML.
                If AllowOverride = False Then
                    If dsChksum.Tables.Count > 0 Then
                        If dsChksum.Tables(0).Rows.Count > 0 Then
                            strArr(0) = "0"
                            ' The V091 text is always read in "en-US", not in the user's language.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"))
                            strArr(1) = strerrmsg
                            strArr(1) = objxml.FuncSetXMLString(objTxnCtrl, ds, strerrmsg)
                        Else
                            strArr(0) = "-1"
                        End If
                    Else
                        strArr(0) = "-1"
                    End If
                Else
                    'Do nothing as Everything has been already set
                    If AllowOverride = True Then
                        ' With override, the DAL result is returned untouched, so the caller
                        ' receives the DAL's own flag and the matching-row XML in element 1.
                        Return strArr
                    Else
                        strArr(0) = "-1"
                    End If

                End If
            Else
                ' Covers the no-match case. Element 1 keeps the DAL's empty string, not response
                ' XML.
                strArr(0) = "-1"

            End If

            ' On the failure path element 1 holds the response XML. On the "-1" paths it holds
            ' whatever the DAL returned.
            Return strArr
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Caption XML used to resolve field captions in every validation message, so it should be set
    ''' before calling the validation functions.
    ''' </summary>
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
