' Validates customer master screen data on the server. Each public method parses the incoming
' screen XML into a DataSet and a field collection using the ScrXmlSchema schema. It stores event
' values such as menu, user, language and the operation tag in instance fields, then runs
' data-access checks. Failed checks are appended to the shared strerrmsg field as resource-backed
' messages, and FuncSetXMLString rebuilds them into the returned XML. FnKeyvaldtn and FnChkExists
' return "0" in element 0 when a check failed and "-1" when none did. ScrXmlSchema, and
' ScrXmlCaption for captions, must be set before the calls, and overlapping calls on one instance
' share the same fields.
Imports System.Xml
Imports TTDataAccess
Imports WELNONO.DAL_CustInfo
Imports DAL_CustInfo
Imports WELNONOFRW.FRW
Imports DAL_WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace BL_CustInfo
''' <summary>
''' Per-call values live in fields rather than locals, so each call's event values and message text
''' stay on the instance until the next call overwrites them.
''' </summary>
Public Class BL_CustomerMob_Upt

#Region "SBU Standard Declaration"

    Dim objErr As WELNONOFRW.FRW.TTErrorHandler.ErrorHandler = New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler()
    ''' <summary>
    ''' Data access for the customer ID, product, ID proof, branch-qualified introducer, employee,
    ''' constitution type, existence and checksum lookups.
    ''' </summary>
    Dim objDAL As clsDAL_CustomerMaster = New DAL_CustInfo.clsDAL_CustomerMaster()
    Dim P_CnStr As String
    ''' <summary>
    ''' Passed to FuncGetXMLString by every method, so it stays Nothing until ScrXmlSchema is
    ''' assigned.
    ''' </summary>
    Private _ScrXmlSchema As String

    Dim P_strType As String
    Dim ObjWELNONO As DAL_WELNONO.clsWELNONO = New DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Parses the request into collclsfld and a DataSet, appends messages, and serialises the
    ''' DataSet with the accumulated messages for the response.
    ''' </summary>
    Dim objxml As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Accumulated message text. Because it is a field, each method passes it into FuncGetXMLString
    ''' first and then appends to it before it is built into the returned XML.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As WELNONO.WELNONOGEN.clsWELNONOGEN = New WELNONO.WELNONOGEN.clsWELNONOGEN

    Dim strScreen, strcrtdby, strcrtddt As String
    Dim intResult As Integer
    ''' <summary>
    ''' Operation tag read from evOprtnTag; it selects which block of FnKeyvaldtn runs.
    ''' </summary>
    Dim struniqueid, mode As String
    ''' <summary>
    ''' Supplies resource message text by key and language, plus XML-to-DataSet conversion in both
    ''' directions.
    ''' </summary>
    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
#End Region


    Public Property ScrXmlSchema As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Runs every applicable check without stopping at the first failure, so all messages reach the
    ''' screen together. Element 0 of the result is "0" if any check failed, else "-1"; element 1 is
    ''' the screen XML with the messages.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim collclsfld As Collection()

        Dim ds As DataSet
        ' strKeyValues is replaced by each DAL call's returned array, so its length then depends
        ' on that DAL method; element 0 = "0" means the lookup rejected the value.
        Dim strKeyValues(2), strvaldtn(2) As String
        Dim strFieldValue, strcolnm, StrMsg, strcaption, strTblnm As String
        Dim dtDOB As Date

        Try
#Region "Standard Attributes and Variable Declarations"

            ds = New DataSet

            ' Later lookups all read row 0 of named tables; a missing table or row raises an
            ' exception that the Catch below rethrows unchanged.
            objxml.FuncGetXMLString(strxml, collclsfld, ds, strerrmsg, _ScrXmlSchema)

            strScreen = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evOprtnTag")
#End Region
            ' Branch check for tags N, M and V: BrID is validated against the operating branch
            ' OprBrId from TBLCONTROL and the screen's menu ID; a rejection adds V025 with the
            ' BrID caption.
            If mode = "N" Or mode = "M" Or mode = "V" Then

                strFieldValue = ds.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                strTblnm = "CUS_tCusMst"
                strcolnm = "BrId"
                Dim objSAMCom As New DAL_SAMCommon
                Dim OprBrID As String = ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                Dim bln As Boolean = objSAMCom.FnIsValidBrId(struniqueid, strFieldValue, OprBrID, strScreen)
                If bln <> True Then
                    strcaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblnm, strcolnm)
                    StrMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim param As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strcaption, StrMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", param, "")
                    strKeyValues(1) = strerrmsg
                    strvaldtn(0) = "0"
                End If
                ' Cleared so the next block's caption and message lookups start from empty values.
                strTblnm = ""
                strcolnm = ""
                strcaption = ""
                StrMsg = ""
            End If

            'Customer ID should not allow spaces & special characters
            If mode = "M" Or mode = "V" Then
                Dim strcusId As Object
                strcusId = ds.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                strTblnm = "CUS_tCusMst"
                strcolnm = "CusID"
                ' FunCusIDChk's array replaces strKeyValues; a "0" status adds V025 with the CusID
                ' caption.
                strKeyValues = objDAL.FunCusIDChk(struniqueid, strcusId)
                If strKeyValues(0) = "0" Then
                    strcaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblnm, strcolnm)
                    StrMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim param As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strcaption, StrMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", param, "")
                    strKeyValues(1) = strerrmsg
                    strvaldtn(0) = "0"
                End If
            End If

            strFieldValue = ""

            ' Taken for any tag other than N, M or V, including NC, MC, GC and an empty tag.
            If (mode = "N") = False And (mode = "M") = False And (mode = "V") = False Then
                strFieldValue = ""
                strTblnm = "TBLCONTROL"
                strcolnm = "Address"

                ' An empty Address in TBLCONTROL adds V001 with the Address caption; the remaining
                ' checks still run.
                If (ds.Tables("TBLCONTROL").Rows(0).Item("Address") = "") Then
                    strcaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblnm, strcolnm)
                    StrMsg = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strcaption, StrMsg), "")
                    strKeyValues(1) = strerrmsg
                    strvaldtn(0) = "0"
                End If

                '#################### Constitution validations start ##############################################################################

                strFieldValue = ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                strTblnm = "CUS_tCusMst"
                strcolnm = "ConstCode"
                ' A blank code skips the lookup, so an absent constitution is not reported by this
                ' block.
                If strFieldValue <> "" Then
                    strKeyValues = objdalcom.FuncIsValidConstitution(struniqueid, strFieldValue)
                    If strKeyValues(0) = "0" Then
                        strcaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblnm, strcolnm)
                        StrMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim param As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strcaption, StrMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", param, "")
                        strKeyValues(1) = strerrmsg
                        strvaldtn(0) = "0"
                    End If
                End If

                '#################### Constituent validations start ##############################################################################

                If ds.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then

                    strTblnm = ""
                    strcolnm = ""
                    strcaption = ""
                    StrMsg = ""

                    strFieldValue = ""
                    strFieldValue = ds.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                    strTblnm = "CUS_tShrAcctMst"
                    strcolnm = "Constituent"
                    If strFieldValue <> "" Then
                        strKeyValues = objdalcom.FuncIsValidConstituent(struniqueid, strFieldValue)
                        If strKeyValues(0) = "0" Then
                            strcaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblnm, strcolnm)
                            StrMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim param As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strcaption, StrMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", param, "")
                            strKeyValues(1) = strerrmsg
                            strvaldtn(0) = "0"
                        End If
                    End If


                    strTblnm = ""
                    strcolnm = ""
                    strcaption = ""
                    StrMsg = ""

                    strFieldValue = ""
                    strFieldValue = ds.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                    strTblnm = "CUS_tShrAcctMst"
                    strcolnm = "PrdID"
                    If strFieldValue <> "" Then
                        strKeyValues = objDAL.FuncIsValidProduct(struniqueid, strFieldValue)
                        If strKeyValues(0) = "0" Then
                            strcaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblnm, strcolnm)
                            StrMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim param As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strcaption, StrMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", param, "")
                            strKeyValues(1) = strerrmsg
                            strvaldtn(0) = "0"
                        End If
                    End If

                End If

                '############################ Introducer validations start ###########################################

                strTblnm = ""
                strcolnm = ""
                strcaption = ""
                StrMsg = ""
                strFieldValue = ""

                ' Runs for every tag on this path; the branch-qualified introducer check below
                ' runs only for NC, MC and GC, so those tags can report both V002 and V048 for one
                ' introducer.
                strFieldValue = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                strTblnm = "CUS_tCusMst"
                strcolnm = "IntroducerID"

                If strFieldValue <> "" Then
                    strKeyValues = objdalcom.FuncIsValidCusID(struniqueid, strFieldValue)
                    If strKeyValues(0) = "0" Then
                        strcaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblnm, strcolnm)
                        StrMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim param As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strcaption, StrMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", param, "")
                        strKeyValues(1) = strerrmsg
                        strvaldtn(0) = "0"
                    End If
                End If


                ' ID proof, date of birth and branch-qualified introducer checks apply only to
                ' these three tags.
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then

                    Dim dsIDProof As New DataSet, strIDProof, strIDMsg As String
                    Dim dsIDProofErr As New DataSet
                    Dim intLast As Integer


                    'For IDProof Details XML record
                    strTblnm = "CUS_tMemTypes"
                    strcolnm = "IdShrtDescr"

                    strIDProof = ds.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                    ' The grid's XML text is loaded into a DataSet and serialised again so it can
                    ' be unescaped below.
                    dsIDProof = ObjTTdll.FnXMLToDS(strIDProof, "")

                    ' Escaped entities become raw characters: "&lt;" and "&amp;lt;" become "<",
                    ' "&gt;" becomes ">", "&amp;quot;" becomes a double quote, and a
                    ' double-escaped ">" followed by escaped CR LF collapses to ">". This hands
                    ' the DAL raw markup instead of escaped text.
                    strIDProof = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIDProof), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")

                    If (strIDProof) <> "" Then

                        strKeyValues = objDAL.FuncIsValidIDProof(struniqueid, strIDProof)
                        'This code is when grid have data
                        If strKeyValues(0) = "1" Then
                            dsIDProofErr = ObjTTdll.FnXMLToDS(strKeyValues(1), "")
                            intLast = dsIDProofErr.Tables(0).Rows.Count - 1
                            For intCnt = 0 To intLast
                                strIDMsg = objxml.FnGetMsg(dsIDProofErr.Tables(0).Rows(intCnt).Item("ERRORNO"), strlang, dsIDProofErr.Tables(0).Rows(intCnt).Item("CTRL"), strTblnm, _ScrXmlCaption)
                                strIDMsg = strIDMsg + " " + dsIDProofErr.Tables(0).Rows(intCnt).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIDProofErr.Tables(0).Rows(intCnt).Item("ERRORNO"), "VALIDATION", strIDMsg, "")
                            Next
                            strKeyValues(0) = "0"
                            strKeyValues(1) = strerrmsg
                        End If
                        If strKeyValues(0) = "0" Then
                            strvaldtn(0) = "0"
                        End If
                    End If

                    'Date of birth validations start
                    strTblnm = ""
                    strcolnm = ""
                    strcaption = ""
                    StrMsg = ""
                    strFieldValue = ""

                    Dim dtBusnsDate As Date
                    ' Both dates are converted straight from the row, so a DBNull DOB or BusnsDate
                    ' raises a cast exception that propagates.
                    dtDOB = ds.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                    dtBusnsDate = ds.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")

                    ' For constitution "17" the rule is reversed: V261 is raised when the person
                    ' has reached 18, that is 216 months. Example: DOB on the 10th and a business
                    ' date on the 9th of the 216th calendar month after gives day 9 = 10 - 1, so
                    ' intResult = 0 and the error is added.
                    If ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then
                        ' This local shadows the class field of the same name, so the field keeps
                        ' its value.
                        Dim intResult As Integer
                        ' DateDiff by month counts calendar month boundaries and ignores the day,
                        ' so the day comparisons settle the exact 216-month case.
                        If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) >= 216 Then
                            If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) = 216 Then
                                If dtBusnsDate.Day >= dtDOB.Day Then
                                    intResult = 0
                                ElseIf dtBusnsDate.Day = (dtDOB.Day - 1) Then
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
                        'Condition based on constitution type
                        If intResult = 0 Then
                            strTblnm = "CUS_tCusMst"
                            strcolnm = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                            strKeyValues(1) = strerrmsg
                            strvaldtn(0) = "0"
                        End If
                    Else

                        Dim strConstCodeType As String
                        Dim strMsgConstCodeType(2) As String

                        strConstCodeType = ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                        ' Element 1 of the returned array is compared with "Individual"; other
                        ' constitution types get no date of birth check.
                        strMsgConstCodeType = objDAL.FuncConstTypeValidation(struniqueid, strConstCodeType)
                        If strMsgConstCodeType(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If dtDOB.AddYears(125) <= dtBusnsDate Or dtDOB.AddYears(18) > dtBusnsDate Then
                                ' AddYears on a 29 February birth date lands on 28 February in a
                                ' non-leap year, so such a person reaches 18 on 28 February.
                                strTblnm = "CUS_tCusMst"
                                strcolnm = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                strKeyValues(1) = strerrmsg
                                strvaldtn(0) = "0"
                            End If
                        End If
                    End If
                    'Date of birth validations end

                    strTblnm = ""
                    strcolnm = ""
                    strcaption = ""
                    StrMsg = ""
                    strFieldValue = ""
                    Dim strIntroBrID As String
                    strFieldValue = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    strIntroBrID = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                    strTblnm = "CUS_tCusMst"
                    strcolnm = "IntroducerID"

                    If strFieldValue <> "" Then
                        ' The introducer is checked together with IntroBrID; a rejection adds V048
                        ' rather than V002.
                        strKeyValues = objDAL.FuncIsValidIntroId(struniqueid, strFieldValue, strIntroBrID)
                        If strKeyValues(0) = "0" Then
                            strcaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblnm, strcolnm)
                            StrMsg = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            Dim param As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strcaption, StrMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", param, "")
                            strKeyValues(1) = strerrmsg
                            strvaldtn(0) = "0"
                        End If
                    End If
                End If

                strTblnm = ""
                strcolnm = ""
                strcaption = ""
                StrMsg = ""
                strFieldValue = ""

                ' The employee ID lookup applies only when WhetherStaff is "TS" or "RS", and a
                ' blank EmpId skips it.
                If ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then '#### Check whether staff or not #####

                    strFieldValue = ds.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                    If strFieldValue <> "" Then
                        strTblnm = "CUS_tCusMst"
                        strcolnm = "EmpId"

                        strKeyValues = objDAL.FuncIsValidEmpId(struniqueid, strFieldValue)
                        If strKeyValues(0) = "0" Then
                            strcaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblnm, strcolnm)
                            StrMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim param As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strcaption, StrMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", param, "")
                            strKeyValues(1) = strerrmsg
                            strvaldtn(0) = "0"
                        End If
                        strTblnm = ""
                        strcolnm = ""
                        strcaption = ""
                        StrMsg = ""
                    End If

                End If 'Staff If condition End
            End If
            ' strvaldtn(0) starts as Nothing, which is not equal to "0", so a run with no failure
            ' ends as "-1".
            If strvaldtn(0) = "0" Then
                strvaldtn(0) = "0"
            Else
                strvaldtn(0) = "-1"
            End If
            ' The response XML carries the parsed fields plus every message appended to strerrmsg.
            strvaldtn(1) = objxml.FuncSetXMLString(collclsfld, ds, strerrmsg)

            Return strvaldtn
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Rejects the request when Fn_schkExists returns "0" for the branch and customer ID from the
    ''' screen. It returns "0" or "-1" in element 0 and the screen XML with any V017 message in
    ''' element 1.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()

        Dim collclsfld() As Collection

        Dim ds_xml As DataSet
        Dim strKeyValues(2), strvaldtn(2) As String

        Dim strBrID, strSprCusId As String

        Try

            ds_xml = New DataSet

            objxml.FuncGetXMLString(strxml, collclsfld, ds_xml, strerrmsg, _ScrXmlSchema)

            strScreen = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(collclsfld, "evOprtnTag")

            strBrID = ds_xml.Tables("CUS_tCusMst").Rows(0).Item("BrID") ' Get the branch from front end
            ' The different-case table name still resolves to CUS_tCusMst, because
            ' DataTableCollection falls back to a case-insensitive name match when only one table
            ' matches.
            strSprCusId = ds_xml.Tables("Cus_tCusMst").Rows(0).Item("CusId") ' get the supercusid from front end
            strKeyValues = objDAL.Fn_schkExists(strUniqueid, strBrID, strSprCusId)
            ' A "0" status appends V017 as a PROCESS message in the user's language.
            If strKeyValues(0) = "0" Then
                strKeyValues(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strKeyValues(1) = strerrmsg
                strKeyValues(1) = objxml.FuncSetXMLString(collclsfld, ds_xml, strerrmsg)
            End If

            If strKeyValues(0) = "0" Then
                strvaldtn(0) = "0"
            Else
                strvaldtn(0) = "-1"
            End If
            ' The XML is rebuilt here for the result, so the copy stored in strKeyValues(1) above
            ' is not what gets returned.
            strvaldtn(1) = objxml.FuncSetXMLString(collclsfld, ds_xml, strerrmsg)

            Return strvaldtn

        Catch
            Throw
        End Try
    End Function
    '***************************************FUNCTION TO CHECK CHECKSUM - Start***********************************

    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()

        Dim collclsfld() As Collection

        Dim ds_xml, DsResult As DataSet
        Dim strKeyValues(2), strvaldtn(2) As String

        Try

            ds_xml = New DataSet
            DsResult = New DataSet

            objxml.FuncGetXMLString(strxml, collclsfld, ds_xml, strerrmsg, _ScrXmlSchema)


            Dim AccountCheckSum As String

            ' The CheckSum value from row 0 of the screen's customer master table is looked up
            ' together with the cusid argument.
            AccountCheckSum = ds_xml.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")

            strKeyValues = objDAL.FuncCUS_sSelCheckSum(strUniqueid, AccountCheckSum, cusid)
            ' An empty element 1 from the DAL means no match, and the result is "-1".
            If strKeyValues(1) <> "" Then
                DsResult = ObjTTdll.FnXMLToDS(strKeyValues(1), "")

                ' Without override, any row in the first result table counts as a conflict; no
                ' tables or no rows give "-1".
                If Not AllowOverride Then
                    'Check Cusvid and CheckSum
                    If DsResult.Tables.Count > 0 Then
                        If DsResult.Tables(0).Rows.Count > 0 Then
                            strKeyValues(0) = "0"
                            ' This message text is always read with "en-US", whatever language the
                            ' user's browser sent.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            strKeyValues(1) = strerrmsg
                            ' On conflict, element 1 becomes the full screen XML containing the
                            ' V091 BREXCEPTIONS message.
                            strKeyValues(1) = objxml.FuncSetXMLString(collclsfld, ds_xml, strerrmsg)
                        Else
                            strKeyValues(0) = "-1"
                        End If
                    Else
                        strKeyValues(0) = "-1"
                    End If
                Else
                    ' With override, the DAL's array is returned untouched, including its own
                    ' status and result XML.
                    If AllowOverride Then
                        Return strKeyValues
                    Else
                        strKeyValues(0) = "-1"
                    End If
                End If
            Else
                strKeyValues(0) = "-1"
            End If
            Return strKeyValues
        Catch
            Throw
        End Try


    End Function
    '***************************************FUNCTION TO CHECK CHECKSUM-End***********************************



    Dim _ScrXmlCaption As String
    ''' <summary>
    ''' Caption source passed to FnReadCaption and FnGetMsg; FnKeyvaldtn's messages need it set
    ''' before the call.
    ''' </summary>
    Public Property ScrXmlCaption As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    Dim strCrtdDtTime As String
    ''' <summary>
    ''' Browser language from evUsrBrwLang, refreshed by FnKeyvaldtn and FnChkExists and used to
    ''' pick resource message text.
    ''' </summary>
    Dim strlang As String
    ''' <summary>
    ''' Common customer lookups used for the constitution, constituent and plain introducer checks.
    ''' </summary>
    Dim objdalcom As New WELNONO.CUS.DAL.clsDAL_CusComFunctions
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
End Class
End Namespace
