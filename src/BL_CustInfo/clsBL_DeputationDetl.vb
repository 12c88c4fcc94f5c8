' Checks a customer screen's submitted XML before it is saved, and reports the outcome in the same
' XML envelope. Each public function parses the XML against the screen schema into a collection of
' envelope values and a DataSet. It then reads row 0 of named tables, calls data-access checks,
' and appends coded messages to the shared strerrmsg field. Most paths return a string array whose
' element 0 is "0" when any check failed and "-1" when all passed, and whose element 1 is the
' re-serialised XML carrying the messages. ScrXmlSchema and ScrXmlCaption should be set first,
' because parsing and caption lookups read them.
#Region "Imports"
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_CustInfo
Imports WELNONO.DAL_WELNONO

#End Region

Namespace BL_CustInfo
Public Class clsBL_DeputationDetl

#Region "Class Level Declaration "

    ''' <summary>
    ''' The error handler and data-access helpers below are created once per instance and reused by
    ''' every call on it.
    ''' </summary>
    Private objErr As New TTErrorHandler.ErrorHandler
    Private objDAL As New clsDAL_TransferDetl
    Private objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    Dim P_CnStr As String
    Private _ScrXmlSchema As String
    Dim P_strType As String
    Dim ObjWELNONO As New clsWELNONO
    Dim objxml As New TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Accumulates validation messages across all steps of a call and is shared by all three
    ''' functions, so one instance should not serve overlapping requests.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    ''' <summary>
    ''' FnKeyvaldtn and FnChkExists take a parameter with this same meaning, so within them the
    ''' parameter shadows this field.
    ''' </summary>
    Dim struniqueid As String
    Dim mode As String
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim strlang As String
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    Private _ScrXmlCaption As String
    Private strCrtdDtTime As String
#End Region

#Region "Properties"
    '***************************************************************
    'Screen Xml Schema
    '***************************************************************
    Public Property ScrXmlSchema() As String
        Get
            ' Passed to FuncGetXMLString by every function, so it governs how the incoming XML is
            ' split into envelope values and tables.
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

#End Region

#Region "Validation Functions"
    ''' <summary>
    ''' Runs key and field checks chosen by the operation tag. Tags N, M and V check the branch, and
    ''' M and V also check the customer ID. Any other tag runs the field checks. NC, MC and GC
    ''' additionally run ID-proof, age and introducer-branch checks. Each failure appends a message
    ''' and marks strValue(0) as "0" without stopping, so one call reports every problem at once.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim objcolLnkEntCols() As Collection
            Dim dsxml As New DataSet
            ' Dim x(2) gives three elements (0 to 2); only the first two carry the status flag and
            ' the message XML.
            Dim strValue(2) As String
            Dim Result(2) As String
            Dim strerrval As String
            Dim strTableName As String
            Dim strKeyFieldName As String
            Dim intloopcount As Integer
            Dim strMsg As String
            Dim strCaption As String
            Dim strkeyvalue1 As String
            Dim strkeyvalue2 As String

            ' Fills objcolLnkEntCols with envelope values and dsxml with the posted tables. Every
            ' later step reads row 0 of those tables, so each named table must be present with at
            ' least one row.
            objxml.FuncGetXMLString(strxml, objcolLnkEntCols, dsxml, strerrmsg, _ScrXmlSchema)

            ' Envelope values are copied into instance fields here; strlang selects the language
            ' for every resource message read later.
            strScreen = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evOprtnTag")

            ' Key-level modes check that the record's branch is valid for the operator's branch on
            ' this screen; a false result gives message V025 with the BrId caption inserted.
            If mode = "N" Or mode = "M" Or mode = "V" Then

                strkeyvalue1 = dsxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                strTableName = "CUS_tCusMst"
                strKeyFieldName = "BrId"
                Dim objSAMCom As New DAL_SAMCommon
                Dim strOprBrId As String = dsxml.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                Dim returnVal As Boolean
                returnVal = objSAMCom.FnIsValidBrId(struniqueid, strkeyvalue1, strOprBrId, strScreen)
                If returnVal = False Then
                    strCaption = objxml.FnReadCaption(_ScrXmlCaption, strTableName, strKeyFieldName)
                    strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strMsgText As String
                    strMsgText = objxml.FnAssgnMsgParam(strCaption, strMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsgText)
                    Result(1) = strerrmsg
                    strValue(0) = "0"
                End If
                ' Work variables are cleared between checks so a caption or message from one check
                ' cannot leak into the next.
                strTableName = ""
                strKeyFieldName = ""
                strCaption = ""
                strMsg = ""
            End If

            ' In modify or view mode the customer must already exist. FunCusIDChk replaces the
            ' whole Result array, and a "0" in element 0 produces V025 against the CusID caption.
            If mode = "M" Or mode = "V" Then

                Dim strCusID As Object
                strCusID = dsxml.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                strTableName = "CUS_tCusMst"
                strKeyFieldName = "CusID"
                Result = objDAL.FunCusIDChk(struniqueid, strCusID)

                If Result(0) = "0" Then
                    strCaption = objxml.FnReadCaption(_ScrXmlCaption, strTableName, strKeyFieldName)
                    strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strMsgText As String
                    strMsgText = objxml.FnAssgnMsgParam(strCaption, strMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsgText)
                    Result(1) = strerrmsg
                    strValue(0) = "0"
                End If

            End If

            strkeyvalue1 = ""

            ' Field-level branch. It covers every tag outside N, M and V, including the NC, MC and
            ' GC tags tested further down.
            If mode <> "N" And mode <> "M" And mode <> "V" Then
                strkeyvalue1 = ""


                strTableName = "TBLCONTROL"
                strKeyFieldName = "Address"
                ' An empty Address is treated as a missing mandatory value and reported with V001
                ' rather than the invalid-value code V002.
                If (dsxml.Tables("TBLCONTROL").Rows(0).Item("Address") = "") Then
                    strCaption = objxml.FnReadCaption(_ScrXmlCaption, strTableName, strKeyFieldName)
                    strMsg = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", objxml.FnAssgnMsgParam(strCaption, strMsg))
                    Result(1) = strerrmsg
                    strValue(0) = "0"
                End If

                ' Code-lookup checks run only when a value was entered. An empty value is skipped
                ' here, and the lookup's "0" means not found.
                strkeyvalue1 = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                strTableName = "CUS_tCusMst"
                strKeyFieldName = "ConstCode"
                If (strkeyvalue1 <> "") Then
                    Result = objdalcom.FuncIsValidConstitution(struniqueid, strkeyvalue1)
                    If (Result(0) = "0") Then
                        strCaption = objxml.FnReadCaption(_ScrXmlCaption, strTableName, strKeyFieldName)
                        strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strMsgText As String
                        strMsgText = objxml.FnAssgnMsgParam(strCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText)
                        Result(1) = strerrmsg
                        strValue(0) = "0"
                    End If
                End If

                ' Share-account fields are checked only for customers of type Member; the
                ' CUS_tShrAcctMst table is read only inside this branch.
                If (dsxml.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member") Then

                    strTableName = ""
                    strKeyFieldName = ""
                    strCaption = ""
                    strMsg = ""
                    strkeyvalue1 = ""
                    strkeyvalue1 = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                    strTableName = "CUS_tShrAcctMst"
                    strKeyFieldName = "Constituent"
                    If (strkeyvalue1 <> "") Then
                        Result = objdalcom.FuncIsValidConstituent(struniqueid, strkeyvalue1)
                        If (Result(0) = "0") Then
                            strCaption = objxml.FnReadCaption(_ScrXmlCaption, strTableName, strKeyFieldName)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strMsgText As String
                            strMsgText = objxml.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText)
                            Result(1) = strerrmsg
                            strValue(0) = "0"
                        End If
                    End If
                    strTableName = ""
                    strKeyFieldName = ""
                    strCaption = ""
                    strMsg = ""
                    strkeyvalue1 = ""
                    strkeyvalue1 = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")

                    strTableName = "CUS_tShrAcctMst"
                    strKeyFieldName = "PrdID"
                    If (strkeyvalue1 <> "") Then
                        Result = objDAL.FuncIsValidProduct(struniqueid, strkeyvalue1)
                        If (Result(0) = "0") Then
                            strCaption = objxml.FnReadCaption(_ScrXmlCaption, strTableName, strKeyFieldName)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strMsgText As String
                            strMsgText = objxml.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText)
                            Result(1) = strerrmsg
                            strValue(0) = "0"
                        End If
                    End If

                End If

                strTableName = ""
                strKeyFieldName = ""
                strCaption = ""
                strMsg = ""
                strkeyvalue1 = ""
                ' Verifies that the introducer exists as a customer, independent of branch. The
                ' NC/MC/GC block below repeats the check together with the introducer's branch.
                strkeyvalue1 = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")

                strTableName = "CUS_tCusMst"
                strKeyFieldName = "IntroducerID"
                If (strkeyvalue1 <> "") Then
                    Result = objdalcom.FuncIsValidCusID(struniqueid, strkeyvalue1)
                    If (Result(0) = "0") Then
                        strCaption = objxml.FnReadCaption(_ScrXmlCaption, strTableName, strKeyFieldName)
                        strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strMsgText As String
                        strMsgText = objxml.FnAssgnMsgParam(strCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText)
                        Result(1) = strerrmsg
                        strValue(0) = "0"
                    End If
                End If

                'AGE CALCULATION

                If (mode = "NC" Or mode = "MC" Or mode = "GC") Then

                    Dim DOB As Date
                    Dim ProcDate As Date
                    Dim CustState As Integer
                    Dim strConstCode As String
                    Dim dsIdProof As New DataSet
                    Dim dsType As New DataSet
                    strTableName = "CUS_tMemTypes"
                    strKeyFieldName = "IdShrtDescr"
                    Dim strIdProofXml As String
                    ' The ID-proof grid arrives as an XML string inside a column, so it is parsed
                    ' into its own DataSet.
                    strIdProofXml = dsxml.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")

                    dsIdProof = ObjTTdll.FnXMLToDS(strIdProofXml)
                    ' Serialising the grid escapes its markup. The nested Replace calls turn the
                    ' entity sequences back into literal angle brackets and quotes so the data
                    ' layer receives plain XML. An empty result skips the ID-proof check.
                    strIdProofXml = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIdProof), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")


                    If (strIdProofXml <> "") Then

                        Dim dsIdProofErr As New DataSet

                        Result = objDAL.FuncIsValidIDProof(struniqueid, strIdProofXml)

                        ' This call inverts the usual flag: "1" means error rows were returned in
                        ' element 1. Each row supplies ERRORNO, CTRL and VALUE; the error text is
                        ' looked up by code and control, the offending value is appended, and
                        ' element 0 is then forced to "0" so the check below marks failure.
                        If (Result(0) = "1") Then
                            dsIdProofErr = ObjTTdll.FnXMLToDS(Result(1))
                            'if record found
                            For intloopcount = 0 To dsIdProofErr.Tables(0).Rows.Count - 1
                                strerrval = ""
                                strerrval = objxml.FnGetMsg(dsIdProofErr.Tables(0).Rows(intloopcount).Item("ERRORNO"), strlang, dsIdProofErr.Tables(0).Rows(intloopcount).Item("CTRL"), strTableName, _ScrXmlCaption)
                                ' The & and + operators both concatenate strings here, giving the
                                ' message text, a space, and then the rejected value.
                                strerrval = strerrval & " " + dsIdProofErr.Tables(0).Rows(intloopcount).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIdProofErr.Tables(0).Rows(intloopcount).Item("ERRORNO"), "VALIDATION", strerrval)
                            Next

                            Result(0) = "0"
                            Result(1) = strerrmsg
                        End If

                        If (Result(0) = "0") Then
                            strValue(0) = "0"
                        End If
                    End If


                    strTableName = ""
                    strKeyFieldName = ""
                    strCaption = ""
                    strMsg = ""
                    strkeyvalue1 = ""

                    ' Both dates come from the posted XML, so age is measured against the business
                    ' date carried in TBLCONTROL rather than the system clock.
                    DOB = dsxml.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                    ProcDate = dsxml.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")


                    ' For constitution code 17, V261 is raised once the holder reaches 18.
                    ' DateDiff by month counts calendar-month boundaries and ignores days, and 216
                    ' is 18 times 12. Beyond 216 months the result is always an error.
                    If dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then

                        If DateDiff(DateInterval.Month, DOB, ProcDate) >= 216 Then
                            ' At exactly 216 months the day decides. For a birth on the 10th, a
                            ' business date on the 10th or later fails, the 9th also fails (one
                            ' day's grace), and the 8th or earlier passes. Below 216 months the
                            ' check passes.
                            If DateDiff(DateInterval.Month, DOB, ProcDate) = 216 Then
                                If ProcDate.Day >= DOB.Day Then
                                    CustState = 0
                                ElseIf ProcDate.Day = DOB.Day - 1 Then
                                    CustState = 0
                                Else
                                    CustState = 1
                                End If
                            Else
                                CustState = 0
                            End If
                        Else
                            CustState = 1
                        End If

                        If CustState = 0 Then
                            strTableName = "CUS_tCusMst"
                            strKeyFieldName = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                            Result(1) = strerrmsg

                            strValue(0) = "0"
                        End If

                    Else

                        Dim strConstType(2) As String

                        ' Any other constitution code is looked up to find its type; only the type
                        ' Individual gets the 18-to-under-125 age rule.
                        strConstCode = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")

                        strConstType = objDAL.FuncConstTypeValidation(struniqueid, strConstCode)

                        ' Element 1 of the lookup holds the type name. Example: a customer born 17
                        ' years and 11 months before the business date has AddYears(18) still in
                        ' the future, so V261 is raised.
                        If strConstType(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If DOB.AddYears(125) <= ProcDate Or DOB.AddYears(18) > ProcDate Then

                                strTableName = "CUS_tCusMst"
                                strKeyFieldName = "DOB"

                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                                Result(1) = strerrmsg
                                strValue(0) = "0"

                            End If
                        End If

                    End If

                    strTableName = ""
                    strKeyFieldName = ""
                    strCaption = ""
                    strMsg = ""
                    strkeyvalue1 = ""

                    ' The introducer is re-checked together with the introducer's branch. A
                    ' failure gives V048 instead of the generic invalid-value message.
                    strkeyvalue1 = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    strkeyvalue2 = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                    strTableName = "CUS_tCusMst"
                    strKeyFieldName = "IntroducerID"
                    If (strkeyvalue1 <> "") Then
                        Result = objDAL.FuncIsValidIntroId(struniqueid, strkeyvalue1, strkeyvalue2)
                        If (Result(0) = "0") Then
                            strCaption = objxml.FnReadCaption(_ScrXmlCaption, strTableName, strKeyFieldName)
                            strMsg = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            Dim strMsgText As String
                            strMsgText = objxml.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strMsgText)

                            Result(1) = strerrmsg
                            strValue(0) = "0"
                        End If
                    End If

                End If

                strTableName = ""
                strKeyFieldName = ""
                strCaption = ""
                strMsg = ""
                strkeyvalue1 = ""

                ' Only staff flags TS or RS require an employee ID check, and an empty EmpId is
                ' skipped even for staff.
                If (dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS") Then
                    strkeyvalue1 = dsxml.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                    If (strkeyvalue1 <> "") Then
                        strTableName = "CUS_tCusMst"
                        strKeyFieldName = "EmpId"
                        Result = objDAL.FuncIsValidEmpId(struniqueid, strkeyvalue1)
                        If (Result(0) = "0") Then
                            strCaption = objxml.FnReadCaption(_ScrXmlCaption, strTableName, strKeyFieldName)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strMsgText As String
                            strMsgText = objxml.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText)
                            Result(1) = strerrmsg
                            strValue(0) = "0"
                        End If
                        strTableName = ""
                        strKeyFieldName = ""
                        strCaption = ""
                        strMsg = ""
                    End If
                End If
            End If

            ' Collapses the outcome to the return convention: "0" if any check failed, otherwise
            ' "-1", because strValue(0) is never set to anything but "0" above.
            If (strValue(0) = "0") Then
                strValue(0) = "0"
            Else
                strValue(0) = "-1"
            End If

            ' The accumulated messages are written back into the envelope, so the caller receives
            ' the original data plus all validation results in one XML string.
            strValue(1) = objxml.FuncSetXMLString(objcolLnkEntCols, dsxml, strerrmsg)

            Return strValue

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "FnChkExists"
    ''' <summary>
    ''' Checks whether a customer keyed by branch and customer ID passes the data layer's existence
    ''' check, appending process message V017 when that check returns "0".
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()

        Try

            Dim objcolLnkEntCols() As Collection

            Dim dsxml As New DataSet

            Dim strValue(2) As String

            Dim strerrLogsMsg(2) As String

            Dim strKey1Value As String
            Dim strKey2Value As String

            objxml.FuncGetXMLString(strxml, objcolLnkEntCols, dsxml, strerrmsg, _ScrXmlSchema)

            strScreen = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(objcolLnkEntCols, "evOprtnTag")

            strKey1Value = dsxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            ' Both keys come from row 0 of the customer table; the data layer receives them as
            ' branch then customer ID.
            strKey2Value = dsxml.Tables("Cus_tCusMst").Rows(0).Item("CusId")

            ' The DAL result replaces strValue entirely. Only element 0 is used afterwards,
            ' because the returned array is built separately in strerrLogsMsg.
            strValue = objDAL.Fn_schkExists(strUniqueid, strKey1Value, strKey2Value)

            If strValue(0) = "0" Then
                strValue(0) = "0"
                ' Reported as a PROCESS message rather than VALIDATION, so callers can tell it
                ' apart from field errors.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"))
                strValue(1) = strerrmsg
                strValue(1) = objxml.FuncSetXMLString(objcolLnkEntCols, dsxml, strerrmsg)
            End If

            If (strValue(0) = "0") Then
                strerrLogsMsg(0) = "0"
            Else
                strerrLogsMsg(0) = "-1"
            End If

            ' The envelope is rebuilt here whether or not V017 was added, so any earlier messages
            ' held in strerrmsg are also returned.
            strerrLogsMsg(1) = objxml.FuncSetXMLString(objcolLnkEntCols, dsxml, strerrmsg)

            Return strerrLogsMsg

        Catch
            Throw
        End Try

    End Function
#End Region

#Region "FnChkSum"

    ''' <summary>
    ''' Looks for other records matching the posted checksum, excluding none other than what the
    ''' data layer filters by cusid. Matches count as a duplicate warning unless AllowOverride is
    ''' set.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()

        Try
            Dim objcolLnkEntCols() As Collection
            Dim dsxml As New DataSet
            Dim dsCheckSum As New DataSet
            Dim strCheckSum As String
            Dim strvalue(2) As String
            Dim Result(2) As String
            objxml.FuncGetXMLString(strxml, objcolLnkEntCols, dsxml, strerrmsg, _ScrXmlSchema)
            ' The checksum is computed elsewhere and posted in the customer row; this function
            ' only compares it.
            strCheckSum = dsxml.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")

            Result = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strCheckSum, cusid)

            ' An empty element 1 means the data layer found nothing, which is reported as a pass
            ' ("-1").
            If Result(1) <> "" Then
                dsCheckSum = ObjTTdll.FnXMLToDS(Result(1))
                If AllowOverride = False Then
                    If dsCheckSum.Tables.Count > 0 Then
                        If dsCheckSum.Tables(0).Rows.Count > 0 Then
                            Result(0) = "0"
                            ' Message V091 is always read in en-US, whatever the user's browser
                            ' language, and is tagged BREXCEPTIONS so the caller can offer an
                            ' override.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"))
                            Result(1) = strerrmsg
                            Result(1) = objxml.FuncSetXMLString(objcolLnkEntCols, dsxml, strerrmsg)
                        Else
                            ' Parsed XML with no tables or no rows is treated the same as no
                            ' match.
                            Result(0) = "-1"
                        End If
                    Else
                        Result(0) = "-1"
                    End If

                ElseIf AllowOverride = True Then

                    ' With override allowed, the data layer's array is returned unchanged, so
                    ' element 0 keeps whatever status it set and element 1 holds raw match XML
                    ' rather than the message envelope.
                    Return Result

                End If
            Else
                Result(0) = "-1"
            End If

            Return Result

        Catch
            Throw
        End Try

    End Function

#End Region

#Region "Property Declaration"
    ''' <summary>
    ''' Caption source passed to FnReadCaption and FnGetMsg, which turn table and field names into
    ''' the labels inserted into messages.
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

End Class
End Namespace
