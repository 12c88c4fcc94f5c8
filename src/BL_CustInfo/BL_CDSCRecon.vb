' Validates one customer master screen submission against data-access classes and returns a
' three-element array in which only slots 0 and 1 are filled. Each function first splits the
' incoming XML with FuncGetXMLString into an envelope parameter collection and a DataSet. It then
' runs its checks and appends each failure to the strerrmsg field. Slot 0 is "0" when a check
' failed and "-1" when none did, and slot 1 normally holds the reply rebuilt by FuncSetXMLString
' from the envelope, the DataSet and the collected messages. ScrXmlSchema must be set before any
' call, and ScrXmlCaption before FnKeyvaldtn, because parsing uses the schema and failure messages
' name fields through the caption XML.
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports WELNONO.CUS.DAL

Namespace BL_CustInfo

''' <summary>
''' The parsing step of FnKeyvaldtn and FnChkExists writes the screen, user, dates, language and
''' mode into instance fields, so those fields always hold values from the most recent message
''' parsed on this instance.
''' </summary>
Public Class BL_CDSCRecon

    Public Sub New()
    End Sub

    '''<summary>
    '''Frame Work Error Handler Class
    '''</summary>
    '''<remarks></remarks>
    Dim objErr As New ErrorHandler

    '''<summary>
    '''BP Class of Customer Master
    '''</summary>
    '''<remarks></remarks>
    Dim objDAL As New clsDAL_CustomerMaster

    '''<summary>
    '''String Connection Variable
    '''</summary>
    '''<remarks></remarks>
    Dim P_CnStr As String

    '''<summary>
    '''Screen XML schema
    '''</summary>
    '''<remarks></remarks>
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' The schema here is passed to FuncGetXMLString by FnKeyvaldtn, FnChkExists and FnChkSum.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value

        End Set
    End Property
    Dim P_strType As String
    Dim ObjTHEMEPROCBS As New clsTHEMEPROCBS
    Dim objxml As New clsXMLMessage

    ''' <summary>
    ''' Holds the accumulated message text: it is passed into FuncGetXMLString, extended by each
    ''' FuncAppendMessage call and folded into the reply by FuncSetXMLString.
    ''' </summary>
    Dim strerrmsg As String
    Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    ''' <summary>
    ''' Holds the operation tag from evOprtnTag. FnKeyvaldtn runs one set of checks for N, M and V
    ''' and another for every other tag, and within that second set it adds more checks for NC, MC
    ''' and GC.
    ''' </summary>
    Dim mode As String
    Dim ObjTTdll As New StrManip
    Dim strlang As String
    Dim objdalcom As New clsDAL_CusComFunctions
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer

    ''' <summary>
    ''' Collects every failure rather than stopping at the first, so the caller receives all
    ''' messages in one reply. Each table is read at row index 0, so each table it names must be
    ''' present with at least one row.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Try
            Dim dsxml As New DataSet
            Dim colParam As Collection()
            ' Slot 0 stays Nothing until a check fails and sets it to "0"; the test at the end of
            ' the function turns the untouched case into "-1".
            Dim strRetValKeyValidation() As String = New String(2) {}
            Dim intUnder18 As Integer
            Dim strField As String
            Dim strTable As String
            Dim strFieldValue As String
            Dim strMsg As String
            Dim StrMsgParam As String
            Dim strCaption As String
            ' Each DAL call below replaces strRetValKey with its own reply, and a "0" in slot 0 of
            ' that reply is treated as a failed lookup.
            Dim strRetValKey() As String = New String(2) {}

            ' Fills colParam with the envelope values and dsxml with the screen tables; every read
            ' below depends on this step.
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, ScrXmlSchema)
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evOprtnTag")
            ' key validation condition
            If (mode = "N" Or mode = "M" Or mode = "V") Then

                ' The entered branch is checked by FnIsValidBrId together with the operating
                ' branch from TBLCONTROL and the screen id; a false result adds V025 with the BrId
                ' caption.
                strFieldValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                strTable = "CUS_tCusMst"
                strField = "BrId"
                Dim objsamcom As DAL_SAMCommon
                objsamcom = New DAL_SAMCommon
                Dim strOprBrId As String = dsxml.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                Dim blnvalid As Boolean = objsamcom.FnIsValidBrId(struniqueid, strFieldValue, strOprBrId, strScreen)
                If blnvalid = False Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                    StrMsgParam = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    strMsg = clsXMLMessage.FnAssgnMsgParam(strCaption, StrMsgParam)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsg, "")
                    strRetValKey(1) = strerrmsg
                    strRetValKeyValidation(0) = "0"

                End If
                ' Clears the scratch caption variables so the next check does not pick up this
                ' check's table, field or text.
                strTable = ""
                strField = ""
                strCaption = ""
                StrMsgParam = ""

            End If

            ' For modify and view, the customer id must also pass FunCusIDChk; a "0" reply adds
            ' V025 with the CusID caption.
            If mode = "M" Or mode = "V" Then

                Dim CusId As Object
                CusId = dsxml.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                strTable = "CUS_tCusMst"
                strField = "CusID"

                strRetValKey = objDAL.FunCusIDChk(struniqueid, CusId)

                If strRetValKey(0) = "0" Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                    StrMsgParam = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    strMsg = clsXMLMessage.FnAssgnMsgParam(strCaption, StrMsgParam)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsg, "")
                    strRetValKey(1) = strerrmsg
                    strRetValKeyValidation(0) = "0"

                End If

            End If


            strFieldValue = ""
            ' Every tag other than N, M and V runs the field checks below, starting with the rule
            ' that Address in TBLCONTROL must not be empty (message V001).
            If mode <> "N" And mode <> "M" And mode <> "V" Then

                strFieldValue = ""
                strTable = "TBLCONTROL"
                strField = "Address"
                If dsxml.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                    StrMsgParam = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, StrMsgParam), "")
                    strRetValKey(1) = strerrmsg
                    strRetValKeyValidation(0) = "0"
                End If

                ' strFieldValue holds each value checked in turn. An empty value skips that
                ' check.
                strFieldValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                strTable = "CUS_tCusMst"
                strField = "ConstCode"
                If strFieldValue <> "" Then
                    ' The constitution code is looked up through the common DAL, and a failure
                    ' adds V002 with the ConstCode caption.
                    strRetValKey = objdalcom.FuncIsValidConstitution(struniqueid, strFieldValue)
                    If strRetValKey(0) = "0" Then
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                        StrMsgParam = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strMsg = clsXMLMessage.FnAssgnMsgParam(strCaption, StrMsgParam)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                        strRetValKey(1) = strerrmsg
                        strRetValKeyValidation(0) = "0"
                    End If
                End If

                ' Constituent and product are read from CUS_tShrAcctMst and checked only when
                ' CustomerType is "Member"; for other types that table is not read.
                If dsxml.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then

                    strTable = ""
                    strField = ""
                    strCaption = ""
                    StrMsgParam = ""
                    strFieldValue = ""
                    strFieldValue = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                    strTable = "CUS_tShrAcctMst"
                    strField = "Constituent"
                    If strFieldValue <> "" Then

                        ' Each empty share account value skips its own lookup, and each failed
                        ' lookup adds V002 with that field's caption.
                        strRetValKey = objdalcom.FuncIsValidConstituent(struniqueid, strFieldValue)
                        If strRetValKey(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                            StrMsgParam = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsg = clsXMLMessage.FnAssgnMsgParam(strCaption, StrMsgParam)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                            strRetValKey(1) = strerrmsg
                            strRetValKeyValidation(0) = "0"
                        End If

                    End If

                    strTable = ""
                    strField = ""
                    strCaption = ""
                    StrMsgParam = ""
                    strFieldValue = ""
                    strFieldValue = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                    strTable = "CUS_tShrAcctMst"
                    strField = "PrdID"
                    If strFieldValue <> "" Then

                        strRetValKey = objDAL.FuncIsValidProduct(struniqueid, strFieldValue)
                        If strRetValKey(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                            StrMsgParam = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsg = clsXMLMessage.FnAssgnMsgParam(strCaption, StrMsgParam)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                            strRetValKey(1) = strerrmsg
                            strRetValKeyValidation(0) = "0"
                        End If

                    End If

                End If


                strTable = ""
                strField = ""
                strCaption = ""
                StrMsgParam = ""
                strFieldValue = ""
                strFieldValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                strTable = "CUS_tCusMst"
                strField = "IntroducerID"
                If strFieldValue <> "" Then

                    ' The introducer is first checked as an existing customer id and reports V002.
                    ' For NC, MC and GC it is checked again further down with IntroBrID, which
                    ' reports V048.
                    strRetValKey = objdalcom.FuncIsValidCusID(struniqueid, strFieldValue)
                    If strRetValKey(0) = "0" Then
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                        StrMsgParam = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strMsg = clsXMLMessage.FnAssgnMsgParam(strCaption, StrMsgParam)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                        strRetValKey(1) = strerrmsg
                        strRetValKeyValidation(0) = "0"
                    End If
                End If
                ' Tags NC, MC and GC add the ID proof, date of birth and introducer-branch checks.
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                    Dim dsIdProof As New DataSet
                    Dim dsIdProofErr As New DataSet
                    Dim strIdXml As String

                    strTable = "CUS_tMemTypes"
                    strField = "IdShrtDescr"
                    ' The ID proof grid arrives as XML text in a single column. It is loaded
                    ' through FnXMLToDS, written back out with FnDSToXML and unescaped before
                    ' being sent to FuncIsValidIDProof.
                    strIdXml = dsxml.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                    dsIdProof = ObjTTdll.FnXMLToDS(strIdXml, "")
                    ' Replaces run innermost first: &lt; and &gt; first, then the double-escaped
                    ' forms. "&amp;gt;&amp;#xD;&amp;#xA;" becomes a single ">", which also drops
                    ' the escaped line break.
                    strIdXml = Replace((Replace((Replace((Replace((Replace(ObjTTdll.FnDSToXML(dsIdProof), "&lt;", "<")), "&gt;", ">")), "&amp;quot;", """")), "&amp;lt;", "<")), "&amp;gt;&amp;#xD;&amp;#xA;", ">")

                    ' An empty grid string skips the ID proof check.
                    If strIdXml <> "" Then

                        strRetValKey = objDAL.FuncIsValidIDProof(struniqueid, strIdXml)
                        ' A "1" in slot 0 means slot 1 carries an error table. Each row's ERRORNO,
                        ' CTRL and VALUE become one appended message, with CTRL and CUS_tMemTypes
                        ' used to find the caption.
                        If strRetValKey(0) = "1" Then

                            dsIdProofErr = ObjTTdll.FnXMLToDS(strRetValKey(1), "")

                            For intA As Integer = 0 To dsIdProofErr.Tables(0).Rows.Count - 1
                                strMsg = objxml.FnGetMsg(dsIdProofErr.Tables(0).Rows(intA).Item("ERRORNO"), strlang, dsIdProofErr.Tables(0).Rows(intA).Item("CTRL"), strTable, _ScrXmlCaption)
                                strMsg = strMsg + " " + dsIdProofErr.Tables(0).Rows(intA).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIdProofErr.Tables(0).Rows(intA).Item("ERRORNO"), "VALIDATION", strMsg, "")

                            Next

                            ' Slot 0 is rewritten to "0" so the test below flags the failure. A
                            ' "0" reply straight from the DAL is flagged too, but it adds no
                            ' message.
                            strRetValKey(0) = "0"
                            strRetValKey(1) = strerrmsg
                        End If

                        If strRetValKey(0) = "0" Then
                            strRetValKeyValidation(0) = "0"
                        End If

                    End If

                    strTable = ""
                    strField = ""
                    strCaption = ""
                    StrMsgParam = ""
                    strFieldValue = ""
                    Dim dtDOB As Date
                    Dim dtBusnsDate As Date
                    ' Both values are converted to Date from the row, so a missing or non-date
                    ' value throws and is rethrown by the Catch.
                    dtDOB = dsxml.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                    dtBusnsDate = dsxml.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")

                    If dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then

                        ' DateDiff by month counts calendar-month boundaries and ignores the day,
                        ' so the day test refines only the exact 216-month (18-year) case. With
                        ' DOB on the 15th and a business date 216 months later, day 15 or later
                        ' gives 0, day 14 also gives 0 through the day-minus-one branch, and day
                        ' 13 gives 1. More than 216 months gives 0, and fewer gives 1.
                        If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) >= 216 Then
                            If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) = 216 Then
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

                        ' intUnder18 = 0 marks the age as not allowed for this constitution.
                        If intUnder18 = 0 Then
                            strTable = "CUS_tCusMst"
                            strField = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                            strRetValKey(1) = strerrmsg
                            strRetValKeyValidation(0) = "0"
                        End If
                    Else
                        Dim ArrRetConst() As String = New String(2) {}
                        Dim StrConstCode As String
                        StrConstCode = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                        ' For any other constitution code, slot 1 of FuncConstTypeValidation gives
                        ' the constitution type, and the age window applies only when that type is
                        ' "Individual".
                        ArrRetConst = objDAL.FuncConstTypeValidation(struniqueid, StrConstCode)
                        If ArrRetConst(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If dtDOB.AddYears(125) <= dtBusnsDate Or dtDOB.AddYears(18) > dtBusnsDate Then
                                strTable = "CUS_tCusMst"
                                strField = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                strRetValKey(1) = strerrmsg
                                strRetValKeyValidation(0) = "0"
                            End If
                        End If
                    End If

                    strTable = ""
                    strField = ""
                    strCaption = ""
                    StrMsgParam = ""
                    strFieldValue = ""

                    strFieldValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    Dim strIntroBrID As String
                    strIntroBrID = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                    strTable = "CUS_tCusMst"
                    strField = "IntroducerID"
                    If strFieldValue <> "" Then

                        ' FuncIsValidIntroId checks the introducer together with the introducer
                        ' branch; a failure adds V048 with the IntroducerID caption.
                        strRetValKey = objDAL.FuncIsValidIntroId(struniqueid, strFieldValue, strIntroBrID)
                        If strRetValKey(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                            StrMsgParam = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            strMsg = clsXMLMessage.FnAssgnMsgParam(strCaption, StrMsgParam)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strMsg, "")
                            strRetValKey(1) = strerrmsg
                            strRetValKeyValidation(0) = "0"
                        End If
                    End If

                End If

                strTable = ""
                strField = ""
                strCaption = ""
                StrMsgParam = ""
                strFieldValue = ""
                ' The employee id check runs only when WhetherStaff is TS or RS and EmpId is not
                ' empty; a failed FuncIsValidEmpId adds V002.
                If dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then

                    strFieldValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                    If strFieldValue <> "" Then
                        strTable = "CUS_tCusMst"
                        strField = "EmpId"
                        strRetValKey = objDAL.FuncIsValidEmpId(struniqueid, strFieldValue)
                        If strRetValKey(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                            StrMsgParam = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsg = clsXMLMessage.FnAssgnMsgParam(strCaption, StrMsgParam)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                            strRetValKey(1) = strerrmsg
                            strRetValKeyValidation(0) = "0"
                        End If

                        strTable = ""
                        strField = ""
                        strCaption = ""
                        StrMsgParam = ""

                    End If


                End If

            End If


            ' Every failed check set strRetValKeyValidation(0) to "0". Messages from every check
            ' stay in strerrmsg.
            If strRetValKeyValidation(0) = "0" Then
                strRetValKeyValidation(0) = "0"
            Else
                strRetValKeyValidation(0) = "-1"
            End If

            ' The reply is rebuilt from the envelope, the screen DataSet and all collected
            ' messages whether or not any check failed.
            strRetValKeyValidation(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)
            Return strRetValKeyValidation

        Catch
            ' Any exception is rethrown unchanged, keeping its original stack.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Caption XML read by FnReadCaption and FnGetMsg to name the failing field in each message.
    ''' </summary>
    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Set from evDateTime by FnKeyvaldtn and FnChkExists.
    ''' </summary>
    Private strCrtdDtTime As String

    '''<summary>
    '''Search Function Checking the key Values
    '''</summary>
    '''<param name="strUniqueid"></param>
    '''<param name="strxml"></param>
    '''<returns></returns>
    '''<remarks></remarks>
    Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        ' Checks whether the branch and customer pair from row 0 of the customer table passes
        ' Fn_schkExists. A "0" reply adds PROCESS message V017 and yields "0"; any other reply
        ' yields "-1".
        Dim colParam As Collection() = Nothing
        Dim dsKey As New DataSet
        Dim strRetvalKeyValidation(2) As String
        Dim strLclRetValKeyVal() As String = New String(2) {}
        Try
            'Security(Start)
            objxml.FuncGetXMLString(strxml, colParam, dsKey, strerrmsg, ScrXmlSchema)
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evOprtnTag")

            'Security(End)
            Dim strBrId As String = dsKey.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            ' DataSet table lookup ignores case when only one table matches the name, so
            ' "Cus_tCusMst" reaches the same table as the line above.
            Dim strCustId As String = dsKey.Tables("Cus_tCusMst").Rows(0).Item("CusId")
            strLclRetValKeyVal = objDAL.Fn_schkExists(strUniqueid, strBrId, strCustId)
            If strLclRetValKeyVal(0) = "0" Then
                strLclRetValKeyVal(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strLclRetValKeyVal(1) = strerrmsg
                strLclRetValKeyVal(1) = objxml.FuncSetXMLString(colParam, dsKey, strerrmsg)
            End If

            If strLclRetValKeyVal(0) = "0" Then
                strRetvalKeyValidation(0) = "0"
            Else
                strRetvalKeyValidation(0) = "-1"
            End If
            ' Slot 1 is always rebuilt here from the envelope, the DataSet and strerrmsg, so V017
            ' reaches the caller through this reply.
            strRetvalKeyValidation(1) = objxml.FuncSetXMLString(colParam, dsKey, strerrmsg)
            Return strRetvalKeyValidation
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sends the CheckSum from row 0 of the customer table, together with cusid, to
    ''' FuncCUS_sSelCheckSum. Rows in the returned XML fail with V091 unless AllowOverride is True,
    ''' in which case the DAL's array is returned as it came. V091 is always read in en-US, because
    ''' this function does not parse the language from the envelope.
    ''' </summary>
    Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Dim colParam As Collection() = Nothing
        Dim dsKey As New DataSet
        Dim ds As New DataSet
        Dim checksum As String
        Dim strRetvalKeyValidation() As String = New String(2) {}
        Dim strLclRetValKeyVal() As String = New String(2) {}
        Try

            objxml.FuncGetXMLString(strxml, colParam, dsKey, strerrmsg, ScrXmlSchema)
            checksum = dsKey.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")
            strRetvalKeyValidation = objDAL.FuncCUS_sSelCheckSum(strUniqueid, checksum, cusid)
            ' An empty slot 1 from the DAL counts as a pass ("-1").
            If strRetvalKeyValidation(1) <> "" Then
                ds = ObjTTdll.FnXMLToDS(strRetvalKeyValidation(1), "")
                If AllowOverride = False Then
                    ' A parsed reply with no table, or with a table that has no rows, counts as a
                    ' pass.
                    If ds.Tables.Count > 0 Then
                        If ds.Tables(0).Rows.Count > 0 Then
                            strRetvalKeyValidation(0) = "0"

                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            strRetvalKeyValidation(1) = strerrmsg
                            ' Slot 1 becomes the rebuilt reply carrying V091 under BREXCEPTIONS.
                            strRetvalKeyValidation(1) = objxml.FuncSetXMLString(colParam, dsKey, strerrmsg)
                        Else
                            strRetvalKeyValidation(0) = "-1"
                        End If
                    Else
                        strRetvalKeyValidation(0) = "-1"
                    End If
                ElseIf AllowOverride = True Then
                    Return strRetvalKeyValidation
                Else
                    strRetvalKeyValidation(0) = "-1"
                End If
            Else

                strRetvalKeyValidation(0) = "-1"
            End If
            Return strRetvalKeyValidation
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Must be set before FnKeyvaldtn so that field captions and ID proof messages can be resolved.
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
