' Validates a customer-master request before it is saved, and checks it against existing records
' for duplicates and matching checksums. Each public method parses the request XML through
' clsXMLMessage into a name-value collection and a DataSet, reads fixed table rows, and calls
' data-access checks. Each failed check appends a localized message to the shared strerrmsg
' string. Methods return a string array whose element 0 is "0" when a check failed and "-1"
' otherwise; element 1 usually holds the request XML rebuilt with the accumulated messages.
' ScrXmlSchema and ScrXmlCaption should be set first, because every method reads them, and fields
' such as strerrmsg, strlang and mode are rewritten by each call, so calls on one instance share
' them.
Imports WELNONOFRW.FRW
Imports System.Data
Imports WELNONO.DAL_WELNONO
Imports WELNONO.DAL_CustInfo
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports System.Data.SqlClient
Namespace BL_CustInfo
Public Class clsBL_FASExecution
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    ''' <summary>
    ''' Customer-master data access, used for the customer ID, product, ID proof, introducer,
    ''' employee, existence and checksum checks.
    ''' </summary>
    Dim objDAL As New clsDAL_CustomerMaster
    ''' <summary>
    ''' Common data access, used here for the constitution, constituent and customer ID lookups.
    ''' </summary>
    Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    Dim P_CnStr As String
    ''' <summary>
    ''' Schema text handed to FuncGetXMLString each time a request is parsed; set through
    ''' ScrXmlSchema.
    ''' </summary>
    Dim _ScrXmlSchema As String
    Private P_strType As String
    Dim ObjWELNONO As New clsWELNONO
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' Message string shared by all methods: FuncGetXMLString receives it during parsing, every
    ''' failed check appends to it, and FuncSetXMLString writes it back into the returned XML.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As New clsWELNONOGEN
    ''' <summary>
    ''' Filled from the request's environment entries (menu, user, log date, language, operation
    ''' tag) at the start of FnKeyvaldtn and FnChkExists; strlang picks the language for resource
    ''' messages and mode selects which checks run.
    ''' </summary>
    Dim strScreen, strcrtdby, strcrtddt, struniqueid, mode, strlang As String
    Dim intResult As Integer
    ''' <summary>
    ''' Used for resource message lookup and for converting between XML strings and DataSets.
    ''' </summary>
    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    ''' <summary>
    ''' Caption XML used to turn a table and column name into the field label shown in a message;
    ''' set through ScrXmlCaption.
    ''' </summary>
    Dim _ScrXmlCaption, strCrtdDtTime As String

    ''' <summary>
    ''' Runs the checks chosen by the operation tag and returns the status array; strMessage only
    ''' receives results from the data-access calls, and the outcome travels in strSubStatus.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim colNVs As Collection() 'Name Value Collection per Entity
        Dim dstxml As New DataSet
        Dim strSubStatus() As String
        Dim strMessage() As String
        Dim strErCap, strMsgText As String
        Try
            ReDim strMessage(2)
            ReDim strSubStatus(2)
            ' Any table or row that a later line reads with Rows(0) must be present in the parsed
            ' DataSet; otherwise the lookup throws and the exception is rethrown to the caller.
            Call objxml.FuncGetXMLString(strxml, colNVs, dstxml, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(colNVs, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colNVs, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colNVs, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colNVs, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colNVs, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colNVs, "evOprtnTag")
            ' Tags N, M and V get only the branch check, plus the customer ID check for M and V;
            ' every other tag takes the full field validation further down.
            If mode = "N" Or mode = "M" Or mode = "V" Then
                Dim sBranch As String = dstxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                Dim strTbNam As String = "CUS_tCusMst"
                Dim strColNam As String = "BrId"
                Dim objSAMCommon As New DAL_SAMCommon
                Dim OprBrId As String = dstxml.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                ' The branch from the customer row is checked against the operating branch in
                ' TBLCONTROL and the current screen.
                Dim blnValidBr As Boolean = objSAMCommon.FnIsValidBrId(struniqueid, sBranch, OprBrId, strScreen)
                If blnValidBr = False Then
                    Dim strMsgParam As String
                    ' Standard message build used by every check: the field caption for the table
                    ' and column comes from the caption XML, the text comes from the resource code
                    ' in the user's language, FnAssgnMsgParam combines the two, and the result is
                    ' appended under the category VALIDATION.
                    strErCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTbNam, strColNam)
                    strMsgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    strMsgParam = clsXMLMessage.FnAssgnMsgParam(strErCap, strMsgText)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsgParam, "")
                    strMessage(1) = strerrmsg
                    ' Element 0 set to "0" marks that at least one check failed; it is normalized
                    ' just before returning.
                    strSubStatus(0) = "0"
                End If
                strTbNam = ""
                strColNam = ""
                strErCap = ""
                strMsgText = ""
            End If
            ' The data-access result replaces strMessage, so a "0" in its element 0 is read as an
            ' unknown customer ID and raises V025.
            If mode = "M" Or mode = "V" Then
                Dim objCusID As Object = dstxml.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                Dim strTbNam As String = "CUS_tCusMst"
                Dim strColNam As String = "CusID"
                strMessage = objDAL.FunCusIDChk(struniqueid, objCusID)
                If strMessage(0) = "0" Then
                    Dim strMsgParam As String
                    strErCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTbNam, strColNam)
                    strMsgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    strMsgParam = clsXMLMessage.FnAssgnMsgParam(strErCap, strMsgText)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsgParam, "")
                    strMessage(1) = strerrmsg
                    strSubStatus(0) = "0"
                End If
            End If
            Dim strValue As String = ""
            ' Reached for any tag other than N, M or V, including NC, MC and GC, which add the
            ' ID-proof, age and introducer checks below.
            If mode <> "N" And mode <> "M" And mode <> "V" Then
                strValue = ""
                Dim strTbNam As String = "TBLCONTROL"
                Dim strColNam As String = "Address"
                ' An empty Address in the control row raises V001.
                If dstxml.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                    strErCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTbNam, strColNam)
                    strMsgText = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strErCap, strMsgText), "")
                    strMessage(1) = strerrmsg
                    strSubStatus(0) = "0"
                End If

                ' ConstCode is looked up only when it is non-empty, so a blank value raises no
                ' V002 here.
                strValue = dstxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                strTbNam = "CUS_tCusMst"
                strColNam = "ConstCode"
                If strValue <> "" Then
                    strMessage = objdalcom.FuncIsValidConstitution(struniqueid, strValue)
                    If strMessage(0) = "0" Then
                        Dim strMsgParam As String
                        strErCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTbNam, strColNam)
                        strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strMsgParam = clsXMLMessage.FnAssgnMsgParam(strErCap, strMsgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                        strMessage(1) = strerrmsg
                        strSubStatus(0) = "0"
                    End If
                End If

                ' Only member customers carry a share-account row, so its Constituent and PrdID
                ' are checked only when CustomerType is exactly "Member".
                If dstxml.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then
                    strTbNam = ""
                    strColNam = ""
                    strErCap = ""
                    strMsgText = ""
                    strValue = ""
                    strValue = dstxml.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                    strTbNam = "CUS_tShrAcctMst"
                    strColNam = "Constituent"
                    If strValue <> "" Then
                        strMessage = objdalcom.FuncIsValidConstituent(struniqueid, strValue)
                        If strMessage(0) = "0" Then
                            Dim strMsgParam As String
                            strErCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTbNam, strColNam)
                            strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsgParam = clsXMLMessage.FnAssgnMsgParam(strErCap, strMsgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                            strMessage(1) = strerrmsg
                            strSubStatus(0) = "0"
                        End If
                    End If
                    strTbNam = ""
                    strColNam = ""
                    strErCap = ""
                    strMsgText = ""
                    strValue = ""
                    strValue = dstxml.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                    strTbNam = "CUS_tShrAcctMst"
                    strColNam = "PrdID"
                    If strValue <> "" Then
                        strMessage = objDAL.FuncIsValidProduct(struniqueid, strValue)
                        If strMessage(0) = "0" Then
                            Dim strMsgParam As String
                            strErCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTbNam, strColNam)
                            strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsgParam = clsXMLMessage.FnAssgnMsgParam(strErCap, strMsgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                            strMessage(1) = strerrmsg
                            strSubStatus(0) = "0"
                        End If
                    End If
                End If

                strTbNam = ""
                strColNam = ""
                strErCap = ""
                strMsgText = ""
                strValue = ""
                ' A non-empty introducer must exist as a customer; for NC, MC and GC it is checked
                ' again below together with IntroBrID.
                strValue = dstxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                strTbNam = "CUS_tCusMst"
                strColNam = "IntroducerID"
                If strValue <> "" Then
                    strMessage = objdalcom.FuncIsValidCusID(struniqueid, strValue)
                    If strMessage(0) = "0" Then
                        Dim strMsgParam As String
                        strErCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTbNam, strColNam)
                        strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strMsgParam = clsXMLMessage.FnAssgnMsgParam(strErCap, strMsgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                        strMessage(1) = strerrmsg
                        strSubStatus(0) = "0"
                    End If
                End If

                ' Only these three tags carry the ID-proof grid and get the age and
                ' introducer-branch checks.
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                    Dim strIDProofXml As String
                    Dim dsIDProofGrid As New DataSet
                    Dim dsIDProofErrors As New DataSet
                    strTbNam = "CUS_tMemTypes"
                    strColNam = "IdShrtDescr"
                    ' The grid is stored as XML inside a single column, so it is loaded into a
                    ' DataSet and serialized again before being sent to the database.
                    strIDProofXml = dstxml.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                    dsIDProofGrid = ObjTTdll.FnXMLToDS(strIDProofXml, "")
                    ' Undoes entity escaping left by the round trip; for example
                    ' "&amp;lt;ID&amp;gt;&amp;#xD;&amp;#xA;" becomes "<ID>", and "&lt;Row&gt;"
                    ' becomes "<Row>".
                    strIDProofXml = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIDProofGrid), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                    If strIDProofXml <> "" Then
                        strMessage = objDAL.FuncIsValidIDProof(struniqueid, strIDProofXml)
                        ' For this check "1" means errors came back: element 1 then holds XML rows
                        ' with ERRORNO, CTRL and VALUE, one message per row, and the status is
                        ' rewritten to "0" afterwards.
                        If strMessage(0) = "1" Then
                            dsIDProofErrors = ObjTTdll.FnXMLToDS(strMessage(1), "")
                            For intA As Integer = 0 To dsIDProofErrors.Tables(0).Rows.Count - 1
                                ' The message is resolved from the error number and control name
                                ' with captions from CUS_tMemTypes, then the offending VALUE is
                                ' added after a space, so VALUE "P1" gives the message text
                                ' followed by " P1".
                                Dim strMsgStr As String = objxml.FnGetMsg(dsIDProofErrors.Tables(0).Rows(intA).Item("ERRORNO"), strlang, dsIDProofErrors.Tables(0).Rows(intA).Item("CTRL"), strTbNam, _ScrXmlCaption)
                                strMsgStr = strMsgStr + " " + dsIDProofErrors.Tables(0).Rows(intA).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIDProofErrors.Tables(0).Rows(intA).Item("ERRORNO"), "VALIDATION", strMsgStr, "") 'Populating message into Global error collection
                            Next

                            strMessage(0) = "0"
                            strMessage(1) = strerrmsg

                        End If
                        ' Catches both a "0" returned directly by the check and a "1" that was
                        ' converted above.
                        If strMessage(0) = "0" Then
                            strSubStatus(0) = "0"
                        End If
                    End If
                    strTbNam = ""
                    strColNam = ""
                    strErCap = ""
                    strMsgText = ""
                    strValue = ""

                    ' The age is measured from the customer's DOB to the business date.
                    Dim dtDOB As Date = dstxml.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                    ' Both dates are cast from the row values, so a missing or non-date DOB or
                    ' BusnsDate throws here.
                    Dim dtBusnsDate As Date = dstxml.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")
                    ' ConstCode "17" uses the reverse rule: the check fails once the customer has
                    ' reached 18 years, instead of failing below 18.
                    If dstxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then
                        Dim intUnderAge As Integer
                        ' 216 months is 18 years. DateDiff by month counts month boundaries and
                        ' ignores the day, so the exact-216 case compares days. Example: DOB on
                        ' day 15 and business date on day 14 of the 216th month gives intUnderAge 0,
                        ' which raises V261. Day 13 gives intUnderAge 1, which passes.
                        If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) >= 216 Then
                            If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) = 216 Then
                                If dtBusnsDate.Day >= dtDOB.Day Then
                                    intUnderAge = 0
                                ElseIf dtBusnsDate.Day = (dtDOB.Day - 1) Then
                                    intUnderAge = 0
                                Else
                                    intUnderAge = 1
                                End If
                            Else
                                ' More than 216 whole months always counts as the limit reached.
                                intUnderAge = 0
                            End If
                        Else
                            ' Fewer than 216 months passes without a message.
                            intUnderAge = 1
                        End If
                        ' intUnderAge 0 means the age limit was reached, so V261 is raised.
                        If (intUnderAge = 0) Then
                            strTbNam = "CUS_tCusMst"
                            strColNam = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                            strMessage(1) = strerrmsg
                            strSubStatus(0) = "0"
                        End If
                    Else
                        Dim constype(2) As String
                        Dim constcode As String
                        constcode = dstxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                        ' Element 1 of the returned array names the constitution type; only the
                        ' value "Individual" gets the 18-to-125 age range, and every other type
                        ' skips the age check.
                        constype = objDAL.FuncConstTypeValidation(struniqueid, constcode)
                        If constype(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If (dtDOB.AddYears(125) <= dtBusnsDate) Or (dtDOB.AddYears(18) > dtBusnsDate) Then
                                strTbNam = "CUS_tCusMst"
                                strColNam = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                strMessage(1) = strerrmsg
                                strSubStatus(0) = "0"
                            End If
                        End If
                    End If
                    strTbNam = ""
                    strColNam = ""
                    strErCap = ""
                    strMsgText = ""
                    strValue = ""
                    strValue = dstxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    ' The introducer is validated together with its branch, and a failure raises
                    ' V048 instead of V002.
                    Dim strIntroBrID As String = dstxml.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                    strTbNam = "CUS_tCusMst"
                    strColNam = "IntroducerID"
                    If strValue <> "" Then
                        strMessage = objDAL.FuncIsValidIntroId(struniqueid, strValue, strIntroBrID)
                        If strMessage(0) = "0" Then
                            Dim strMsgParam As String
                            strErCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTbNam, strColNam)
                            strMsgText = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            strMsgParam = clsXMLMessage.FnAssgnMsgParam(strErCap, strMsgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strMsgParam, "")
                            strMessage(1) = strerrmsg
                            strSubStatus(0) = "0"
                        End If
                    End If
                End If

                strTbNam = ""
                strColNam = ""
                strErCap = ""
                strMsgText = ""
                strValue = ""
                ''Validate Staff Id 
                If dstxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or dstxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                    strValue = dstxml.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                    If strValue <> "" Then
                        strTbNam = "CUS_tCusMst"
                        strColNam = "EmpId"
                        strMessage = objDAL.FuncIsValidEmpId(struniqueid, strValue)
                        If strMessage(0) = "0" Then
                            Dim strMsgParam As String
                            strErCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTbNam, strColNam)
                            strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsgParam = clsXMLMessage.FnAssgnMsgParam(strErCap, strMsgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                            strMessage(1) = strerrmsg
                            strSubStatus(0) = "0"
                        End If
                        strTbNam = ""
                        strColNam = ""
                        strErCap = ""
                        strMsgText = ""
                    End If
                End If



            End If
            ' Collapses the result so that element 0 is "0" if any check failed and "-1" if none
            ' did.
            If strSubStatus(0) = "0" Then
                strSubStatus(0) = "0"
            Else
                strSubStatus(0) = "-1"
            End If
            ' Element 1 returns the request rebuilt from the parsed collection and DataSet
            ' together with every message appended above.
            strSubStatus(1) = objxml.FuncSetXMLString(colNVs, dstxml, strerrmsg)
            Return strSubStatus
        Catch ex As Exception
            ' Rethrows with the original stack trace, so parsing or lookup failures reach the
            ' caller unchanged.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks whether a record with the request's branch and customer ID already exists, and
    ''' reports it with message V017 under the category PROCESS.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Dim colNVs As Collection()
        Dim dstxml As New DataSet
        Dim strAppStatus() As String
        Dim strSubStatus() As String
        Try
            ReDim strAppStatus(2)
            ReDim strSubStatus(2)
            Dim strBrID As String
            Dim strCusID As String
            Call objxml.FuncGetXMLString(strxml, colNVs, dstxml, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(colNVs, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colNVs, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colNVs, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colNVs, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colNVs, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colNVs, "evOprtnTag")
            strBrID = dstxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            ' Resolves to the same table as CUS_tCusMst, because DataSet table names are matched
            ' without regard to case when only one table fits.
            strCusID = dstxml.Tables("Cus_tCusMst").Rows(0).Item("CusId")
            strSubStatus = objDAL.Fn_schkExists(strUniqueid, strBrID, strCusID)
            ' A "0" from the existence check is treated as a failure and adds V017 to the shared
            ' message string.
            If strSubStatus(0) = "0" Then
                strSubStatus(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strSubStatus(1) = strerrmsg
                strSubStatus(1) = objxml.FuncSetXMLString(colNVs, dstxml, strerrmsg)
            End If
            If strSubStatus(0) = "0" Then
                strAppStatus(0) = "0"
            Else
                strAppStatus(0) = "-1"
            End If
            ' Element 1 is rebuilt after the status is set, so the caller receives any V017
            ' message inside the returned XML.
            strAppStatus(1) = objxml.FuncSetXMLString(colNVs, dstxml, strerrmsg)
            Return strAppStatus
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Compares the request's CheckSum with stored data for cusid; this method reads no environment
    ''' entries, so its message is always read in en-US.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Dim colNVs As Collection()
        Dim dstxml As New DataSet
        Dim dsChksum As New DataSet
        Dim strAppStatus() As String
        Dim strSubStatus() As String
        Try
            ReDim strAppStatus(2)
            ReDim strSubStatus(2)
            Dim strChkSumValue As String
            Call objxml.FuncGetXMLString(strxml, colNVs, dstxml, strerrmsg, _ScrXmlSchema)
            strChkSumValue = dstxml.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")
            ' The returned element 1 is treated as XML rows; an empty string means no match and
            ' gives "-1".
            strSubStatus = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strChkSumValue, cusid)
            If strSubStatus(1) <> "" Then
                dsChksum = ObjTTdll.FnXMLToDS(strSubStatus(1), "")
                ' Without override, any returned row makes the result "0" with V091 under
                ' BREXCEPTIONS, and element 1 then holds the request XML rebuilt with that
                ' message.
                If AllowOverride = False Then
                    If dsChksum.Tables.Count > 0 Then
                        If dsChksum.Tables(0).Rows.Count > 0 Then
                            strSubStatus(0) = "0"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            strSubStatus(1) = strerrmsg
                            strSubStatus(1) = objxml.FuncSetXMLString(colNVs, dstxml, strerrmsg)
                        Else
                            strSubStatus(0) = "-1"
                        End If
                    Else
                        strSubStatus(0) = "-1"
                    End If
                ElseIf AllowOverride = True Then
                    Return strSubStatus
                Else
                    strSubStatus(0) = "-1"
                End If
            Else
                ' In every "-1" path element 1 still holds whatever the checksum lookup returned,
                ' not rebuilt request XML.
                strSubStatus(0) = "-1"
            End If
            Return strSubStatus
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Schema used to parse the request in all three methods; set it before calling them.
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
    ''' Caption XML used to label fields in validation messages; set it before calling FnKeyvaldtn.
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
