' Validates customer-master entry data that arrives as an XML message, and returns a status flag
' together with the message XML rebuilt with any validation text appended. Each public method
' first parses the XML with FuncGetXMLString into an event collection and a DataSet. It then reads
' envelope values such as the user language and the operation tag, and runs lookups through the
' data-access objects, appending a resource message for every failed check. The parsed envelope
' values and the running message text live in class-level fields shared by all methods, so one
' instance should not serve concurrent calls. ScrXmlSchema and ScrXmlCaption should be set before
' calling, because parsing and caption lookups read them.
Imports WELNONOFRW.FRW.Utility
Imports WELNONO.DAL_CustInfo
Imports WELNONO.DAL_Common
Imports WELNONO.DAL_WELNONO


Namespace BL_CustInfo
Public Class clsBL_LoanMaster

    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objDAL As New clsDAL_CustomerMaster
    Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions

    Dim P_CnStr As String
    Dim _ScrXmlSchema As String
    Dim P_strType As String
    Dim ObjWELNONO As New clsWELNONO
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Running message text. FuncGetXMLString receives it, and each failed check extends it through
    ''' FuncAppendMessage. These methods never clear it, and FuncSetXMLString writes it into the
    ''' returned XML.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    ''' <summary>
    ''' Outcome of the age test for constitution code "17": 0 means the date of birth is rejected
    ''' and 1 means it passes.
    ''' </summary>
    Dim intResult As Integer

    Dim struniqueid As String
    Dim mode As String

    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strlang As String

    Dim dsxml As DataSet
    Dim strscreenxml As String
    ''' <summary>
    ''' Loop index for the ID proof message rows, kept as a class field rather than a local.
    ''' </summary>
    Dim intA As Integer
    ''' <summary>
    ''' Schema passed to FuncGetXMLString whenever a method parses its input XML.
    ''' </summary>
    Property ScrXmlSchema() As String
        Get
            Return Me._ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            Me._ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs the key and field checks for a customer record and returns a three-element array.
    ''' Element 0 is "0" if any check failed and "-1" if all passed, element 1 is the input message
    ''' rebuilt with the accumulated messages, and element 2 is unused. The operation tag decides
    ''' which checks run: N, M and V check branch and customer keys only, while every other tag runs
    ''' the field checks. Each table that is read must hold at least one row; a missing table or row
    ''' raises an exception, which the Catch rethrows unchanged.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try

            Dim strKeyTable, strKeyValue, strCtrlName, strCtrlCaption, strMsg, strErrorNo As String
            Dim dsTemp As New DataSet
            ' strRetVal(0) stays Nothing until a check fails, which is how the final step tells a
            ' pass from a failure.
            Dim strRetVal(2) As String
            ' Reused for every data-access result. Each lookup replaces the whole array, so only
            ' strerrmsg carries earlier messages forward.
            Dim arrRetString(2) As String
            Dim ecolResult As Collection()

            ' Fills ecolResult with the envelope entries and dsTemp with the record tables;
            ' everything below reads row 0 of those tables.
            objxml.FuncGetXMLString(strxml, ecolResult, dsTemp, strerrmsg, _ScrXmlSchema)


            ' Envelope values: the language selects the message resources and the operation tag
            ' selects which group of checks runs.
            strScreen = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evOprtnTag")


            ' New, modify and view operations check that the record's branch is valid for the
            ' operator's branch (OprBrId in TBLCONTROL) on this screen.
            If mode = "N" Or mode = "M" Or mode = "V" Then
                strKeyValue = dsTemp.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                strKeyTable = "CUS_tCusMst"
                strCtrlName = "BrId"
                Dim objSAMCommon As New DAL_SAMCommon
                Dim strOprBrId As String = dsTemp.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                Dim blnrtn As Boolean = objSAMCommon.FnIsValidBrId(struniqueid, strKeyValue, strOprBrId, strScreen)
                ' A rejected branch appends V025 with the branch caption substituted into the
                ' message. Processing continues, so later failures are reported together with this
                ' one.
                If Not blnrtn Then
                    strCtrlCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strKeyTable, strCtrlName)
                    strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strNewMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCtrlCaption, strMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strNewMsg)
                    arrRetString(1) = strerrmsg
                    strRetVal(0) = "0"
                End If
                ' Cleared so the next check starts from empty caption and message values.
                strKeyTable = ""
                strCtrlName = ""
                strCtrlCaption = ""
                strMsg = ""
            End If
            ' Modify and view also require the customer id to pass FunCusIDChk; new records skip
            ' this check.
            If mode = "M" Or mode = "V" Then

                Dim objCusId As Object
                objCusId = dsTemp.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                strKeyTable = "CUS_tCusMst"
                strCtrlName = "CusID"
                ' The result replaces arrRetString. An element 0 of "0" means the id failed, and
                ' V025 is appended with the CusID caption.
                arrRetString = objDAL.FunCusIDChk(struniqueid, CStr(objCusId))
                If arrRetString(0) = "0" Then
                    strCtrlCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strKeyTable, strCtrlName)
                    strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strNewMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCtrlCaption, strMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strNewMsg)
                    arrRetString(1) = strerrmsg
                    strRetVal(0) = "0"
                End If
            End If
            strKeyValue = ""
            ' Any other operation tag runs the field checks below and none of the key checks
            ' above.
            If mode <> "N" And mode <> "M" And mode <> "V" Then
                strKeyValue = ""
                strKeyTable = "TBLCONTROL"
                strCtrlName = "Address"
                ' An empty Address in TBLCONTROL is reported with V001, while the field lookups
                ' that follow use V002 for values the data layer rejects.
                If dsTemp.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                    strCtrlCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strKeyTable, strCtrlName)
                    strMsg = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCtrlCaption, strMsg))
                    arrRetString(1) = strerrmsg
                    strRetVal(0) = "0"
                End If
                strKeyValue = dsTemp.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                strKeyTable = "CUS_tCusMst"
                strCtrlName = "ConstCode"
                ' Each optional field is looked up only when non-empty, so a blank constitution,
                ' constituent, product, introducer or employee id passes without a lookup.
                If strKeyValue <> "" Then
                    arrRetString = objdalcom.FuncIsValidConstitution(struniqueid, strKeyValue)
                    If arrRetString(0) = "0" Then
                        strCtrlCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strKeyTable, strCtrlName)
                        strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strNewMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCtrlCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strNewMsg)
                        arrRetString(1) = strerrmsg
                        strRetVal(0) = "0"
                    End If

                End If

                ' Only a CustomerType of "Member" has the share-account table checked, so
                ' CUS_tShrAcctMst needs a row only for members.
                If dsTemp.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then
                    strKeyTable = ""
                    strCtrlName = ""
                    strCtrlCaption = ""
                    strMsg = ""
                    strKeyValue = ""

                    strKeyValue = dsTemp.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                    strKeyTable = "CUS_tShrAcctMst"
                    strCtrlName = "Constituent"

                    If strKeyValue <> "" Then
                        arrRetString = objdalcom.FuncIsValidConstituent(struniqueid, strKeyValue)
                        If arrRetString(0) = "0" Then
                            strCtrlCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strKeyTable, strCtrlName)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strNewMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCtrlCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strNewMsg)
                            arrRetString(1) = strerrmsg
                            strRetVal(0) = "0"
                        End If
                    End If
                    strKeyTable = ""
                    strCtrlName = ""
                    strCtrlCaption = ""
                    strMsg = ""
                    strKeyValue = ""

                    strKeyValue = dsTemp.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                    strKeyTable = "CUS_tShrAcctMst"
                    strCtrlName = "PrdID"
                    If strKeyValue <> "" Then
                        arrRetString = objDAL.FuncIsValidProduct(struniqueid, strKeyValue)
                        If arrRetString(0) = "0" Then
                            strCtrlCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strKeyTable, strCtrlName)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strNewMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCtrlCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strNewMsg)
                            arrRetString(1) = strerrmsg
                            strRetVal(0) = "0"
                        End If
                    End If

                End If


                strKeyTable = ""
                strCtrlName = ""
                strCtrlCaption = ""
                strMsg = ""
                strKeyValue = ""

                ' The introducer is first checked as an existing customer id. The NC/MC/GC block
                ' below checks it again together with the introducer's branch and reports V048.
                strKeyValue = dsTemp.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                strKeyTable = "CUS_tCusMst"
                strCtrlName = "IntroducerID"
                If strKeyValue <> "" Then
                    arrRetString = objdalcom.FuncIsValidCusID(struniqueid, strKeyValue)
                    If arrRetString(0) = "0" Then
                        strCtrlCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strKeyTable, strCtrlName)
                        strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strNewMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCtrlCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strNewMsg)
                        arrRetString(1) = strerrmsg
                        strRetVal(0) = "0"
                    End If

                End If

                ' The NC, MC and GC tags add ID proof, age and introducer-branch checks on top of
                ' the field checks above.
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                    Dim dsIDProof As New DataSet
                    Dim dsMsg As New DataSet
                    strKeyTable = "CUS_tMemTypes"
                    strCtrlName = "IdShrtDescr"
                    Dim strIdProofXml As String
                    ' The ID proof grid arrives as XML text inside a column. It is loaded into a
                    ' DataSet and written back out before validation.
                    strIdProofXml = dsTemp.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                    dsIDProof = ObjTTdll.FnXMLToDS(strIdProofXml)
                    ' The Replace calls apply from the innermost outward and turn entity-escaped
                    ' markers from the round trip back into markup, so the data layer receives the
                    ' grid as plain XML text.
                    strIdProofXml = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIDProof), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                    If strIdProofXml <> "" Then
                        arrRetString = objDAL.FuncIsValidIDProof(struniqueid, strIdProofXml)
                        ' Here the convention is reversed: "1" from FuncIsValidIDProof means
                        ' problems were found, and element 1 then holds XML rows with ERRORNO,
                        ' CTRL and VALUE.
                        If arrRetString(0) = "1" Then
                            dsMsg = ObjTTdll.FnXMLToDS(arrRetString(1))
                            ' One message per row: the text for ERRORNO, labelled with the CTRL
                            ' caption and followed by the offending VALUE, is appended under that
                            ' error number.
                            For intA = 0 To dsMsg.Tables(0).Rows.Count - 1
                                strMsg = objxml.FnGetMsg(dsMsg.Tables(0).Rows(intA).Item("ERRORNO"), strlang, dsMsg.Tables(0).Rows(intA).Item("CTRL"), strKeyTable, _ScrXmlCaption)
                                strMsg = strMsg + " " + dsMsg.Tables(0).Rows(intA).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsMsg.Tables(0).Rows(intA).Item("ERRORNO"), "VALIDATION", strMsg)
                            Next
                            ' Converted to the "0" failure convention so the test just below marks
                            ' the whole result as failed.
                            arrRetString(0) = "0"
                            arrRetString(1) = strerrmsg

                        End If
                        If arrRetString(0) = "0" Then
                            strRetVal(0) = "0"
                        End If
                    End If
                    strKeyTable = ""
                    strCtrlName = ""
                    strCtrlCaption = ""
                    strMsg = ""
                    strKeyValue = ""
                    ' Both values go through CDate, so a DOB or BusnsDate that cannot be read as a
                    ' date raises an exception.
                    Dim dtBirth As Date = CDate(dsTemp.Tables("CUS_tCusMst").Rows(0).Item("DOB"))
                    Dim dtBusnsDate As Date = CDate(dsTemp.Tables("TBLCONTROL").Rows(0).Item("BusnsDate"))
                    ' Constitution code "17" takes the month-count test below. Other codes ask the
                    ' data layer for the constitution type, and only "Individual" gets the
                    ' 18-to-124-year range.
                    If (dsTemp.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17") Then

                        ' 216 months is 18 years. DateDiff counts month boundaries, so at exactly
                        ' 216 the day decides: a business day on or after the birth day, or
                        ' exactly one day before it, rejects, and any earlier day passes. Example:
                        ' born on the 10th, with the business date 216 boundaries later on the
                        ' 9th, gives intResult 0 and V261; on the 8th it gives 1. More than 216
                        ' always rejects and fewer always passes.
                        If (DateDiff(DateInterval.Month, dtBirth, dtBusnsDate) >= 216) Then
                            If (DateDiff(DateInterval.Month, dtBirth, dtBusnsDate) = 216) Then
                                If (dtBusnsDate.Day >= dtBirth.Day) Then
                                    intResult = 0
                                ElseIf (dtBusnsDate.Day = dtBirth.Day - 1) Then
                                    intResult = 0
                                Else
                                    intResult = 1
                                End If
                            Else
                                intResult = 0
                            End If

                        Else
                            intResult = 1
                        End If
                        ' A rejected date appends V261 as read from the resources, without a
                        ' caption parameter.
                        If (intResult = 0) Then
                            strKeyTable = "CUS_tCusMst"
                            strCtrlName = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                            arrRetString(1) = strerrmsg
                            strRetVal(0) = "0"
                        End If
                    Else
                        Dim arrConstTypeValidation(2) As String
                        Dim strConstCode As String
                        strConstCode = dsTemp.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                        ' Element 1 of this result is compared with "Individual"; any other type
                        ' skips the age check.
                        arrConstTypeValidation = objDAL.FuncConstTypeValidation(struniqueid, strConstCode)
                        If (arrConstTypeValidation(1) = "Individual") Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If (dtBirth.AddYears(125) <= dtBusnsDate) Or (dtBirth.AddYears(18) > dtBusnsDate) Then
                                strKeyTable = "CUS_tCusMst"
                                strCtrlName = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                                arrRetString(1) = strerrmsg
                                strRetVal(0) = "0"
                            End If
                        End If
                    End If
                    strKeyTable = ""
                    strCtrlName = ""
                    strCtrlCaption = ""
                    strMsg = ""
                    strKeyValue = ""
                    strKeyValue = dsTemp.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    ' IntroBrID is read before the empty test, so the column must exist even when
                    ' there is no introducer.
                    Dim strIntroBrId As String = dsTemp.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                    strKeyTable = "CUS_tCusMst"
                    strCtrlName = "IntroducerID"
                    If strKeyValue <> "" Then

                        arrRetString = objDAL.FuncIsValidIntroId(struniqueid, strKeyValue, strIntroBrId)
                        If arrRetString(0) = "0" Then
                            strCtrlCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strKeyTable, strCtrlName)
                            strMsg = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            Dim strNewMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCtrlCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strNewMsg)
                            arrRetString(1) = strerrmsg
                            strRetVal(0) = "0"
                        End If

                    End If

                End If
                strKeyTable = ""
                strCtrlName = ""
                strCtrlCaption = ""
                strMsg = ""
                strKeyValue = ""

                ' Only WhetherStaff values "TS" and "RS" require the employee id to pass
                ' FuncIsValidEmpId.
                If dsTemp.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or dsTemp.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                    strKeyValue = dsTemp.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                    If strKeyValue <> "" Then
                        strKeyTable = "CUS_tCusMst"
                        strCtrlName = "EmpId"
                        arrRetString = objDAL.FuncIsValidEmpId(struniqueid, strKeyValue)
                        If arrRetString(0) = "0" Then
                            strCtrlCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strKeyTable, strCtrlName)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strNewMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCtrlCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strNewMsg)
                            arrRetString(1) = strerrmsg
                            strRetVal(0) = "0"
                        End If
                        strKeyTable = ""
                        strCtrlName = ""
                        strCtrlCaption = ""
                        strMsg = ""
                    End If
                End If
            End If


            ' Collapses the outcome: a failed check left "0"; otherwise element 0 is still Nothing
            ' and becomes "-1".
            If strRetVal(0) = "0" Then
                strRetVal(0) = "0"
            Else
                strRetVal(0) = "-1"
            End If
            ' The returned XML carries the original envelope and tables plus every message
            ' appended above.
            strRetVal(1) = objxml.FuncSetXMLString(ecolResult, dsTemp, strerrmsg)


            Return strRetVal
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Asks the data layer about the record's branch and customer id pair and returns the same
    ''' two-part result as FnKeyvaldtn. It returns "0" with a V017 PROCESS message when
    ''' Fn_schkExists answers "0", and "-1" otherwise. The table is named both CUS_tCusMst and
    ''' Cus_tCusMst; DataSet lookup by name falls back to a case-insensitive match when only one
    ''' table matches.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try

            Dim ecolResult As Collection()
            Dim dsCust As New DataSet
            Dim strRetVal() As String
            Dim arrRetString() As String
            Dim strCusId As String
            Dim strBrId As String
            ReDim strRetVal(2)
            ReDim arrRetString(2)

            objxml.FuncGetXMLString(strxml, ecolResult, dsCust, strerrmsg, _ScrXmlSchema)

            ' strlang chooses the language of the V017 text; the other envelope values only
            ' refresh the shared fields.
            strScreen = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(ecolResult, "evOprtnTag")

            strBrId = dsCust.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            strCusId = dsCust.Tables("Cus_tCusMst").Rows(0).Item("CusId")
            arrRetString = objDAL.Fn_schkExists(strUniqueid, strBrId, strCusId)

            ' A "0" from Fn_schkExists triggers V017 under the PROCESS category rather than
            ' VALIDATION.
            If arrRetString(0) = "0" Then
                arrRetString(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"))
                arrRetString(1) = strerrmsg
                arrRetString(1) = objxml.FuncSetXMLString(ecolResult, dsCust, strerrmsg)
            End If


            If arrRetString(0) = "0" Then
                strRetVal(0) = "0"
            Else
                strRetVal(0) = "-1"
            End If
            ' Element 1 is always the rebuilt XML, including the V017 message when it was added.
            strRetVal(1) = objxml.FuncSetXMLString(ecolResult, dsCust, strerrmsg)

            Return strRetVal
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Compares the record's CheckSum with stored data for cusid through FuncCUS_sSelCheckSum and
    ''' returns that call's array with its flag adjusted. The flag becomes "-1" when nothing comes
    ''' back, or when AllowOverride is False and the returned XML has no table or no rows. It
    ''' becomes "0", with a V091 BREXCEPTIONS message and the rebuilt XML, when rows are found. With
    ''' AllowOverride True and a non-empty reply, the data-layer array is returned untouched.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try

            Dim ecolResult As Collection()
            Dim dsCust As New DataSet
            Dim dsAudit As New DataSet
            Dim strRetVal() As String
            Dim arrRetString() As String
            Dim strChecksum As String
            ReDim strRetVal(2)
            ReDim arrRetString(2)

            objxml.FuncGetXMLString(strxml, ecolResult, dsCust, strerrmsg, _ScrXmlSchema)


            ' CheckSum comes from row 0 of CUS_tCusMst in the incoming XML, while the customer id
            ' comes from the cusid parameter rather than from the XML.
            strChecksum = dsCust.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")

            arrRetString = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strChecksum, cusid)

            ' An empty element 1 means no matching data and is reported as "-1" without parsing.
            If arrRetString(1) <> "" Then

                dsAudit = ObjTTdll.FnXMLToDS(arrRetString(1))

                ' Override skips the row test, so the caller receives the data layer's own flag
                ' and XML.
                If AllowOverride = False Then
                    If dsAudit.Tables.Count > 0 Then
                        If dsAudit.Tables(0).Rows.Count > 0 Then
                            arrRetString(0) = "0"
                            ' The V091 text is read with the fixed language en-US rather than the
                            ' user's browser language.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"))
                            arrRetString(1) = strerrmsg

                            arrRetString(1) = objxml.FuncSetXMLString(ecolResult, dsCust, strerrmsg)
                            ' Element 1 now holds the rebuilt message XML in place of the returned
                            ' rows.
                            Return arrRetString

                        Else
                            ' On the "-1" paths, element 1 still holds the XML returned by the
                            ' data layer.
                            arrRetString(0) = "-1"
                            Return arrRetString


                        End If
                    Else
                        arrRetString(0) = "-1"
                        Return arrRetString

                    End If

                Else
                    Return arrRetString

                End If

            Else
                arrRetString(0) = "-1"
                Return arrRetString

            End If

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Caption source used by FnReadCaption and FnGetMsg to label messages with screen captions;
    ''' set it before running the checks.
    ''' </summary>
    Property ScrXmlCaption() As String
        Get
            Return Me._ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            Me._ScrXmlCaption = Value
        End Set
    End Property
    Dim _ScrXmlCaption As String
    ''' <summary>
    ''' Filled from evDateTime by both XML-parsing validation methods.
    ''' </summary>
    Dim strCrtdDtTime As String
End Class
End Namespace
