' Validates a customer master record that arrives as an XML message, using business-layer checks.
' Each public function parses the message with the schema in ScrXmlSchema into an event-entity
' collection and the DataSet dsCusInfo. It then runs lookups through the data-access objects,
' appends coded messages to the shared strerrmsg field, and rebuilds the XML with those messages.
' Callers must set ScrXmlSchema before any call, and FnKeyvaldtn also reads captions from
' ScrXmlCaption. FnKeyvaldtn and FnChkExists return element 0 as "0" when a check failed and "-1"
' otherwise, with element 1 holding the rebuilt XML. Event values such as screen, user, language
' and mode sit in class fields, so an instance carries them from one call to the next.
Imports System.Data.OleDb
Imports WELNONO.DAL_CustInfo
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.ExceptionMgmt
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.WELNONOGEN

Namespace BL_CustInfo
Public Class clsBL_HouseLoan
    Dim objErr As New ErrorHandler
    ''' <summary>
    ''' Customer-master data-access object that supplies the CusID, product, ID-proof, introducer,
    ''' constitution-type, employee, existence and checksum lookups used below.
    ''' </summary>
    Dim objDAL As New clsDAL_CustomerMaster
    ''' <summary>
    ''' Shared customer data-access helpers used for the constitution, constituent and customer-ID
    ''' lookups.
    ''' </summary>
    Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    Dim P_CnStr As String
    Dim _ScrXmlSchema As String
    Dim P_strType As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' Accumulated message XML. Every failed check appends to it, and FuncSetXMLString embeds it in
    ''' the returned XML. As a field, it lives across calls on the same instance.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As New clsWELNONOGEN
    ''' <summary>
    ''' Event values read from the message entities by FnKeyvaldtn and FnChkExists. The mode value
    ''' (evOprtnTag) decides which checks FnKeyvaldtn runs.
    ''' </summary>
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim mode As String
    ''' <summary>
    ''' Used to read resource messages by code and language, and to convert between XML text and
    ''' DataSets.
    ''' </summary>
    Dim ObjTTdll As New StrManip
    Dim strlang As String
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    ''' <summary>
    ''' Schema passed to FuncGetXMLString when each public function parses its input XML, so it must
    ''' be set before any of them is called.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    ''************************************************************************************************
    ''Purpose: Customer inforamtion Master Validation
    ''Modified: 06/05/2004 
    ''************************************************************************************************
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        ' Runs every check that applies to the mode and collects all failures rather than stopping
        ' at the first. ErrArr(0) becomes "0" as soon as any check fails.
        Try
            Dim colEntity() As Collection
            Dim dsCusInfo As New DataSet
            Dim ErrArr() As String
            Dim ErrArray(2) As String
            Dim Result_Code As String
            ErrArr = New String(2) {}
            Dim ctr As String
            Dim tblName As String
            Dim colName As String
            Dim strCaption As String
            Dim strBrIdValue As String
            Dim strCusIDValue As String
            Dim strStaff As String
            Dim strErrorString As String
            Dim strKeyValue As String
            Dim DtlXml As String
            Dim strXmlToChk As String
            ' Every later read indexes Rows(0) of a named table. A missing or empty table
            ' therefore throws, and the Catch below rethrows it.
            objxml.FuncGetXMLString(strxml, colEntity, dsCusInfo, strerrmsg, _ScrXmlSchema)

            strScreen = objWELNONOGEN.FnRtnEntColValue(colEntity, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colEntity, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colEntity, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colEntity, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colEntity, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colEntity, "evOprtnTag")

            ' New, modify and view modes check the record's branch against the operator's branch
            ' (OprBrId) for this screen. A failure adds V025, with the caption filled into the
            ' resource text by FnAssgnMsgParam.
            If mode = "N" Or mode = "M" Or mode = "V" Then
                strBrIdValue = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("BrID")
                tblName = "CUS_tCusMst"
                colName = "BrId"
                Dim objcusmst As New DAL_SAMCommon
                Dim UsrBrCod As String
                Dim BrValid As Boolean
                UsrBrCod = dsCusInfo.Tables("TBLCONTROL").Rows(0)("OprBrId")
                BrValid = objcusmst.FnIsValidBrId(struniqueid, strBrIdValue, UsrBrCod, strScreen)

                If BrValid = False Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblName, colName)
                    strErrorString = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    DtlXml = clsXMLMessage.FnAssgnMsgParam(strCaption, strErrorString)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", DtlXml, "")
                    ErrArray(1) = strerrmsg
                    ErrArr(0) = "0"
                End If
                tblName = "" : colName = "" : strCaption = "" : strErrorString = ""
            End If

            ' Only modify and view check the customer ID. FunCusIDChk returning "0" in element 0
            ' adds V025 against CusID.
            If mode = "M" Or mode = "V" Then
                ''*************** Checking if the CusID does not exists 
                Dim CusID As Object
                CusID = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("CusID")

                tblName = "CUS_tCusMst"
                colName = "CusID"
                ErrArray = objDAL.FunCusIDChk(struniqueid, CusID)
                If ErrArray(0) = "0" Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblName, colName)
                    strErrorString = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    DtlXml = clsXMLMessage.FnAssgnMsgParam(strCaption, strErrorString)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", DtlXml, "")
                    ErrArray(1) = strerrmsg
                    ErrArr(0) = "0"
                End If
            End If
            ''*****************
            ''***************** Checking ConstCode is Valid
            strKeyValue = "" : ctr = "" : strStaff = ""
            ' Any mode other than N, M and V (for example NC, MC or GC) runs the field-level
            ' checks below instead of the branch and CusID checks.
            If mode <> "N" And mode <> "M" And mode <> "V" Then
                strKeyValue = "" : ctr = ""
                tblName = "TBLCONTROL"
                colName = "Address"
                ' An empty Address in the control table raises V001. The remaining checks still
                ' run, so the caller receives all messages together.
                If dsCusInfo.Tables("TBLCONTROL").Rows(0)("Address") = "" Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblName, colName)
                    strErrorString = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strErrorString), "")
                    ErrArray(1) = strerrmsg
                    ErrArr(0) = "0"
                End If


                strKeyValue = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("ConstCode")
                tblName = "CUS_tCusMst"
                colName = "ConstCode"
                ' A blank code is skipped here and in each following lookup. Only a non-empty
                ' value is sent to the data layer, where "0" in element 0 produces V002.
                If strKeyValue <> "" Then
                    ErrArray = objdalcom.FuncIsValidConstitution(struniqueid, strKeyValue)
                    If ErrArray(0) = "0" Then
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblName, colName)
                        strErrorString = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        DtlXml = clsXMLMessage.FnAssgnMsgParam(strCaption, strErrorString)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", DtlXml, "")
                        ErrArray(1) = strerrmsg
                        ErrArr(0) = "0"
                    End If
                End If

                ' Constituent and product are checked only for Member customers, and both are read
                ' from the first row of the share-account table.
                If dsCusInfo.Tables("CUS_tCusMst").Rows(0)("CustomerType") = "Member" Then
                    tblName = "" : colName = "" : strCaption = "" : strErrorString = "" : strKeyValue = ""
                    strKeyValue = dsCusInfo.Tables("CUS_tShrAcctMst").Rows(0)("Constituent")
                    tblName = "CUS_tShrAcctMst"
                    colName = "Constituent"
                    If strKeyValue <> "" Then
                        ErrArray = objdalcom.FuncIsValidConstituent(struniqueid, strKeyValue)
                        If ErrArray(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblName, colName)
                            strErrorString = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            DtlXml = clsXMLMessage.FnAssgnMsgParam(strCaption, strErrorString)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", DtlXml, "")
                            ErrArray(1) = strerrmsg
                            ErrArr(0) = "0"
                        End If
                    End If

                    ''*****************
                    'Checking if the PrdId does not exists
                    tblName = "" : colName = "" : strCaption = "" : strErrorString = "" : strKeyValue = ""
                    strKeyValue = dsCusInfo.Tables("CUS_tShrAcctMst").Rows(0)("PrdID")
                    tblName = "CUS_tShrAcctMst"
                    colName = "PrdID"
                    If strKeyValue <> "" Then
                        ErrArray = objDAL.FuncIsValidProduct(struniqueid, strKeyValue)
                        If ErrArray(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblName, colName)
                            strErrorString = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            DtlXml = clsXMLMessage.FnAssgnMsgParam(strCaption, strErrorString)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", DtlXml, "")
                            ErrArray(1) = strerrmsg
                            ErrArr(0) = "0"
                        End If
                    End If
                End If
                ''*****************
                'Checking if the IntroducerID does not exists
                tblName = "" : colName = "" : strCaption = "" : strErrorString = "" : strKeyValue = ""
                ' IntroducerID is checked here as a customer ID in every non-N/M/V mode. In NC, MC
                ' and GC it is checked again below together with IntroBrID, so one value can add
                ' both V002 and V048.
                strKeyValue = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("IntroducerID")
                tblName = "CUS_tCusMst"
                colName = "IntroducerID"
                If strKeyValue <> "" Then
                    ErrArray = objdalcom.FuncIsValidCusID(struniqueid, strKeyValue)
                    If ErrArray(0) = "0" Then
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblName, colName)
                        strErrorString = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        DtlXml = clsXMLMessage.FnAssgnMsgParam(strCaption, strErrorString)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", DtlXml, "")
                        ErrArray(1) = strerrmsg
                        ErrArr(0) = "0"
                    End If
                End If

                ''*****************
                'Checking the ID proof validation if the mode is NC,MC & GC
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                    Dim dsIdProof As New DataSet
                    Dim dsIdProofErr As New DataSet
                    Dim tmpStr As String
                    Dim intj As Integer
                    tblName = "CUS_tMemTypes"
                    colName = "IdShrtDescr"
                    ' The ID-proof grid arrives as XML text in Description_GrdXml. It is loaded
                    ' into a DataSet and then serialised again.
                    tmpStr = dsCusInfo.Tables("CUS_tMemTypes").Rows(0)("Description_GrdXml")
                    dsIdProof = ObjTTdll.FnXMLToDS(tmpStr, "")
                    ' Entity-escaped markup in the serialised XML, including double-escaped forms
                    ' and an escaped CR/LF after a closing bracket, is turned back into literal
                    ' brackets and quotes. This makes the data layer receive plain XML.
                    tmpStr = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIdProof), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                    If tmpStr <> "" Then
                        ' Here the data layer uses "1" in element 0 to mean errors were found,
                        ' with element 1 holding a table of ERRORNO, CTRL and VALUE rows. Each row
                        ' becomes one message, with its VALUE appended after the localised text.
                        ErrArray = objDAL.FuncIsValidIDProof(struniqueid, tmpStr)
                        If ErrArray(0) = "1" Then
                            dsIdProofErr = ObjTTdll.FnXMLToDS(ErrArray(1), "")
                            For intj = 0 To dsIdProofErr.Tables(0).Rows.Count - 1
                                strErrorString = objxml.FnGetMsg(dsIdProofErr.Tables(0).Rows(intj)("ERRORNO"), strlang, dsIdProofErr.Tables(0).Rows(intj)("CTRL"), tblName, _ScrXmlCaption)
                                strErrorString = strErrorString + " " + dsIdProofErr.Tables(0).Rows(intj)("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIdProofErr.Tables(0).Rows(intj)("ERRORNO"), "VALIDATION", strErrorString, "")
                            Next
                            ' Setting the code to "0" lets the shared check below mark the whole
                            ' validation as failed.
                            ErrArray(0) = "0"
                            ErrArray(1) = strerrmsg
                        End If
                        If ErrArray(0) = "0" Then
                            ErrArr(0) = "0"
                        End If
                    End If

                    ''*****************
                    tblName = "" : colName = "" : strCaption = "" : strErrorString = ""
                    strKeyValue = ""
                    'Checking the Date of Birth (DOB) against the age limits
                    Dim dtDOB As Date
                    Dim dtBusDt As Date
                    Dim intUnder18 As Integer
                    ' Age is measured from DOB to the business date in the control table, not to
                    ' the system clock.
                    dtDOB = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("DOB")
                    dtBusDt = dsCusInfo.Tables("TBLCONTROL").Rows(0)("BusnsDate")
                    ' For ConstCode "17" the rule is inverted: the customer must be under 18, and
                    ' intUnder18 = 0 (18 or over) raises V261.
                    If dsCusInfo.Tables("CUS_tCusMst").Rows(0)("ConstCode") = "17" Then
                        ' DateDiff by month counts month boundaries crossed and ignores days. A
                        ' result of 216 (18 × 12) therefore only shows that the birthday month has
                        ' been reached, and the exact case compares days.
                        If DateDiff(DateInterval.Month, dtDOB, dtBusDt) >= 216 Then
                            If DateDiff(DateInterval.Month, dtDOB, dtBusDt) = 216 Then
                                ' Example: with DOB on the 15th and the business date on the 14th
                                ' of the month 216 months later, 14 = 15 - 1, so intUnder18 = 0
                                ' and V261 is raised. A business date on the 13th leaves
                                ' intUnder18 = 1 and passes.
                                If dtBusDt.Day >= dtDOB.Day Then
                                    intUnder18 = 0
                                ElseIf dtBusDt.Day = dtDOB.Day - 1 Then
                                    intUnder18 = 0
                                Else
                                    ' intUnder18 = 1 means under 18, which is the accepted case here.
                                    intUnder18 = 1
                                End If
                            Else
                                intUnder18 = 0
                            End If
                        Else
                            ' Fewer than 216 months always counts as under 18, so no message is
                            ' added.
                            intUnder18 = 1
                        End If

                        If intUnder18 = 0 Then
                            tblName = "CUS_tCusMst"
                            colName = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                            ErrArray(1) = strerrmsg
                            ErrArr(0) = "0"
                        End If
                    Else
                        Dim strConstTypeArr() As String
                        Dim strConstCode As String
                        ReDim strConstTypeArr(2)
                        strConstCode = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("ConstCode")
                        ' Other constitution codes look up their type, and only the type
                        ' "Individual" in element 1 gets the age-range check.
                        strConstTypeArr = objDAL.FuncConstTypeValidation(struniqueid, strConstCode)
                        If strConstTypeArr(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If dtDOB.AddYears(125) <= dtBusDt Or dtDOB.AddYears(18) > dtBusDt Then
                                tblName = "CUS_tCusMst"
                                colName = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                ErrArray(1) = strerrmsg
                                ErrArr(0) = "0"
                            End If
                        End If
                    End If
                    ''*****************
                    'Checking if the Introduer id does not exists
                    tblName = "" : colName = "" : strCaption = "" : strErrorString = "" : strKeyValue = ""
                    Dim strIntroducerID, strIntroBrID As String

                    strIntroducerID = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("IntroducerID")
                    strIntroBrID = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("IntroBrID")

                    tblName = "CUS_tCusMst"
                    colName = "IntroducerID"
                    ' The introducer is validated together with its branch, and a "0" result adds
                    ' V048.
                    If strIntroducerID <> "" Then
                        ErrArray = objDAL.FuncIsValidIntroId(struniqueid, strIntroducerID, strIntroBrID)
                        If ErrArray(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblName, colName)
                            strErrorString = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            DtlXml = clsXMLMessage.FnAssgnMsgParam(strCaption, strErrorString)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", DtlXml, "")
                            ErrArray(1) = strerrmsg
                            ErrArr(0) = "0"
                        End If
                    End If
                End If

                tblName = "" : colName = "" : strCaption = "" : strErrorString = "" : strKeyValue = ""

                ' Staff customers (WhetherStaff TS or RS) with a non-blank EmpId must pass
                ' FuncIsValidEmpId, or V002 is added. This check runs only in non-N/M/V modes.
                If dsCusInfo.Tables("CUS_tCusMst").Rows(0)("WhetherStaff") = "TS" Or dsCusInfo.Tables("CUS_tCusMst").Rows(0)("WhetherStaff") = "RS" Then
                    strKeyValue = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("EmpId")
                    If Not strKeyValue = "" Then
                        tblName = "CUS_tCusMst"
                        colName = "EmpId"

                        ErrArray = objDAL.FuncIsValidEmpId(struniqueid, strKeyValue)
                        If ErrArray(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblName, colName)
                            strErrorString = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            DtlXml = clsXMLMessage.FnAssgnMsgParam(strCaption, strErrorString)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", DtlXml, "")
                            ErrArray(1) = strerrmsg
                            ErrArr(0) = "0"
                        End If

                        tblName = "" : colName = "" : strCaption = "" : strErrorString = ""
                    End If
                End If
            End If

            ' At this point ErrArr(0) is either "0" from a failed check or still unset, and the
            ' unset case becomes "-1".
            If ErrArr(0) = "0" Then
                ErrArr(0) = "0"
            Else
                ErrArr(0) = "-1"
            End If

            ' Element 1 is the request rebuilt with every appended message, and element 2 is left
            ' unset.
            ErrArr(1) = objxml.FuncSetXMLString(colEntity, dsCusInfo, strerrmsg)

            Return ErrArr
        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace.
            Throw
        End Try
    End Function
    ''************************************************************************************************
    ''Purpose:  CHk the CusId existence
    ''Modified: 15/02/10
    ''************************************************************************************************


    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        ' Fn_schkExists is called with the message's branch and customer ID. A "0" in element 0
        ' adds V017 and maps to "0", and any other value maps to "-1".
        Dim dsCusInfo As New DataSet
        Dim colEntity() As Collection
        Dim strBrId As String
        Dim strCusId As String
        Dim Err_Array(2) As String
        Dim result_code(2) As String
        Try
            objxml.FuncGetXMLString(strxml, colEntity, dsCusInfo, strerrmsg, _ScrXmlSchema)
            ' Refreshes the shared event fields, so V017 is read in this request's language.
            strScreen = objWELNONOGEN.FnRtnEntColValue(colEntity, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colEntity, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colEntity, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colEntity, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colEntity, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colEntity, "evOprtnTag")

            strBrId = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("BrID")
            ' The lookup spells the table "Cus_tCusMst". DataSet table-name lookup falls back to a
            ' case-insensitive match when only one table matches, so this reads the same row as
            ' the line above.
            strCusId = dsCusInfo.Tables("Cus_tCusMst").Rows(0)("CusId")

            Err_Array = objDAL.Fn_schkExists(strUniqueid, strBrId, strCusId)


            ' V017 is recorded under the PROCESS category rather than VALIDATION.
            If Err_Array(0) = "0" Then
                Err_Array(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                Err_Array(1) = strerrmsg
                Err_Array(1) = objxml.FuncSetXMLString(colEntity, dsCusInfo, strerrmsg)
            End If

            If Err_Array(0) = "0" Then
                result_code(0) = "0"
            Else
                result_code(0) = "-1"
            End If
            ' Result element 1 is rebuilt from the current message set whether or not V017 was
            ' added.
            result_code(1) = objxml.FuncSetXMLString(colEntity, dsCusInfo, strerrmsg)

            Return result_code
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        ' Sends the message's CheckSum and cusid to FuncCUS_sSelCheckSum, whose element 1 carries
        ' XML of the returned rows. With AllowOverride False, any returned row yields "0" plus
        ' V091.
        Dim dsCusInfo As New DataSet
        Dim ds As New DataSet
        Dim colEntity() As Collection
        Dim CheckSum As String
        Dim Err_Array(2) As String
        Dim result_code(2) As String
        Try
            ' Only the parsed DataSet is used here, and the event fields keep whatever a previous
            ' call set.
            objxml.FuncGetXMLString(strxml, colEntity, dsCusInfo, strerrmsg, _ScrXmlSchema)


            CheckSum = dsCusInfo.Tables("CUS_tCusMst").Rows(0)("CheckSum")

            Err_Array = objDAL.FuncCUS_sSelCheckSum(strUniqueid, CheckSum, cusid)
            ' An empty element 1 means the data layer returned nothing, so the result is "-1".
            If Not Err_Array(1) = "" Then
                ds = ObjTTdll.FnXMLToDS(Err_Array(1), "")
                ' Example: with AllowOverride False, one returned row gives "0" and V091, while
                ' zero rows or no tables give "-1".
                If AllowOverride = False Then
                    If Not ds.Tables.Count = 0 Then
                        If ds.Tables(0).Rows.Count > 0 Then

                            Err_Array(0) = "0"
                            ' V091 is read in fixed "en-US" rather than the caller's language, and
                            ' is recorded under BREXCEPTIONS.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            Err_Array(1) = strerrmsg
                            Err_Array(1) = objxml.FuncSetXMLString(colEntity, dsCusInfo, strerrmsg)
                        Else
                            Err_Array(0) = "-1"
                        End If
                    Else
                        Err_Array(0) = "-1"
                    End If
                Else
                    ' With AllowOverride True, the data layer's array is returned as it was set,
                    ' including its raw result XML, and V091 is not added.
                    If AllowOverride = True Then
                        Return Err_Array
                    Else
                        Err_Array(0) = "-1"
                    End If
                End If
            Else
                Err_Array(0) = "-1"
            End If

            ' Element 1 holds the rebuilt XML only in the V091 case. When "-1" follows returned
            ' data with no rows or tables, element 1 still holds the data layer's text.
            Return Err_Array
        Catch ex As Exception
            Throw
        End Try
    End Function
#Region " Enitiy to Collection Attribute Property " 
    ''' <summary>
    ''' Caption XML that FnReadCaption and FnGetMsg use to turn a table and column into the label
    ''' placed in messages, so FnKeyvaldtn needs it set.
    ''' </summary>
    Private _ScrXmlCaption As String
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Date-time event value written by FnKeyvaldtn and FnChkExists. As a class field it is in
    ''' scope for them even though it is declared after the methods.
    ''' </summary>
    Dim strCrtdDtTime As String
End Class
End Namespace
