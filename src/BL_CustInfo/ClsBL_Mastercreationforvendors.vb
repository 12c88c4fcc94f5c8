' Validates customer master data that arrives as a screen XML message, and returns any failures as
' coded messages embedded back into that XML. Each public function unpacks the message with
' clsXMLMessage.FuncGetXMLString into a collection of session values and a DataSet of tables, then
' checks fields through data-access helpers. Each failure adds a coded message to the shared
' strerrmsg buffer, and most paths rebuild the XML with FuncSetXMLString. Results come back as a
' string array whose first element is "0" when a check failed and "-1" when it passed. All three
' functions parse with ScrXmlSchema, and FnKeyvaldtn also reads field captions from ScrXmlCaption,
' so these properties are set on the instance before those calls.
Imports System.Xml.XPath
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTTaskScheduler
Imports WELNONOFRW.FRW.TTCryptoGraphy
Imports System.Math
Imports WELNONO.CUS.DAL
Imports WELNONO.DAL_CustInfo


Namespace BL_CustInfo
''' <summary>
''' Each call overwrites the session fields (screen, user, dates, language, mode), so they always
''' hold the values of the most recent call.
''' </summary>
Public Class ClsBL_Mastercreationforvendors
    'Declaration
    Private objErr As New ErrorHandler
    ''' <summary>
    ''' Data-access object behind the customer-specific lookups: customer ID, product, ID proof,
    ''' constitution type, introducer, employee, existence and checksum checks.
    ''' </summary>
    Private objDAL As New clsDAL_MasterCreationForVendors
    Private P_CnStr As String
    Private _ScrXmlSchema As String
    Private P_strType As String
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private dsOM As DataSet
    Private objxml As New clsXMLMessage
    ''' <summary>
    ''' Message buffer shared by all three functions. It goes into FuncGetXMLString, each
    ''' FuncAppendMessage call adds to it, and FuncSetXMLString writes it into the returned XML.
    ''' </summary>
    Private strerrmsg As String
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private strScreen As String, StrRet As String, strcrtdby As String, strcrtddt As String, intResult As Int32, SellerCode As String
    Private Brid As String
    Private ColnEntVar() As Collection
    Private struniqueid As String, objXMLMsg As New clsXMLMessage
    Private ObjDALComm As New DAL_SAMCommon
    ''' <summary>
    ''' mode holds the evOprtnTag session value. In FnKeyvaldtn it decides which group of checks
    ''' runs.
    ''' </summary>
    Private mode As String, retval As String, strretval As String = "-1", intretval As Int32
    Private ObjTTdll As New StrManip
    Private strlang As String, objdalcom As New clsDAL_CusComFunctions
    Private dsxml As DataSet, strscreenxml As String, stropbrid As String, strmnuid As String, StrMsgParam As String, strerrmsg1 As String
    Private StrLclRet(2) As String, intA As Int32
    Private _ScrXmlCaption As String
    Private objBSGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private strCrtdDtTime As String

    ''' <summary>
    ''' Schema text handed to FuncGetXMLString when each function parses its input XML.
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
    ''' Runs field checks chosen by the operation tag and collects every failure, rather than
    ''' stopping at the first one. Element 0 of the result is "0" if any check failed and "-1"
    ''' otherwise. Element 1 is the rebuilt XML carrying the accumulated messages.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection, dsxml As DataSet, intMsgNo As Int32
        Dim strBrId As String, strCaption As String, strCusID As Object
        Dim strtable As String, strMsgText As String
        Dim strFieldValue As String, strcol As String, strIdProofXml As String, strret As String()
        Dim strMsg As String, strctrlval() As String
        Try
            dsxml = New DataSet
            strctrlval = New String(2) {}
            strret = New String(2) {}
            ' Fills ColnEntVar with the session entries and dsxml with the screen tables. Every
            ' later lookup reads row 0 of a named table, so a missing table or an empty one raises
            ' an exception, which the Catch rethrows.
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)

            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            ' Tags N, M and V check only branch and customer identity. Every other tag skips
            ' straight to the field checks in the Else-style block further down.
            If (mode = "N" Or mode = "M" Or mode = "V") Then

                strBrId = dsxml.Tables("CUS_tCusMst").Rows(0)("BrID")
                strtable = "CUS_tCusMst"
                strcol = "BrId"
                Dim boolval As Boolean
                Dim objSAMCom As New DAL_SAMCommon
                Dim strOprBrId As String
                strOprBrId = dsxml.Tables("TBLCONTROL").Rows(0)("OprBrId")
                ' The branch in CUS_tCusMst is checked against the operator's branch for this
                ' screen. A False result adds V025 with the BrId caption as its parameter.
                boolval = objSAMCom.FnIsValidBrId(struniqueid, strBrId, strOprBrId, strScreen)
                If boolval = False Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcol)
                    strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsgText, "")
                    strret(1) = strerrmsg
                    strctrlval(0) = "0"
                End If
                ' The working variables are cleared so that the next check starts from blank
                ' caption and message text.
                strtable = ""
                strcol = ""
                strCaption = ""
                strMsg = ""
            End If

            If mode = "M" Or mode = "V" Then
                strCusID = dsxml.Tables("CUS_tCusMst").Rows(0)("CusID")
                strtable = "CUS_tCusMst"
                strcol = "CusID"
                ' strret is replaced by the array the DAL returns. Its element 0 of "0" means the
                ' customer ID was not accepted, and element 1 is then overwritten with the message
                ' buffer.
                strret = objDAL.FunCusIDChk(struniqueid, strCusID)
                If (strret(0) = "0") Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcol)
                    strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsgText, "")
                    strret(1) = strerrmsg
                    strctrlval(0) = "0"
                End If
            End If

            ' strBrId is reused below to hold the constitution code, not a branch.
            strBrId = ""

            If (mode <> "N" And mode <> "M" And mode <> "V") Then
                strBrId = ""
                strtable = "TBLCONTROL"
                strcol = "Address"
                ' An empty Address in TBLCONTROL adds V001. The caption comes from the TBLCONTROL
                ' table entry in the caption XML.
                If (dsxml.Tables("TBLCONTROL").Rows(0)("Address") = "") Then

                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcol)
                    strMsg = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", strMsgText, "")
                    strret(1) = strerrmsg
                    strctrlval(0) = "0"
                End If

                strBrId = dsxml.Tables("CUS_tCusMst").Rows(0)("ConstCode")
                strtable = "CUS_tCusMst"
                strcol = "ConstCode"

                ' An empty constitution code skips the lookup, so no message is added for a blank
                ' value here.
                If (strBrId <> "") Then
                    strret = objdalcom.FuncIsValidConstitution(struniqueid, strBrId)
                    If (strret(0) = "0") Then
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcol)
                        strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText, "")
                        strret(1) = strerrmsg
                        strctrlval(0) = "0"
                    End If
                End If

                ' Only when CustomerType is exactly "Member" are the Constituent and PrdID fields
                ' in CUS_tShrAcctMst checked. Each field is checked only when non-empty, and a
                ' failure adds V002.
                If (dsxml.Tables("CUS_tCusMst").Rows(0)("CustomerType") = "Member") Then
                    strtable = ""
                    strcol = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""
                    strFieldValue = dsxml.Tables("CUS_tShrAcctMst").Rows(0)("Constituent")
                    strtable = "CUS_tShrAcctMst"
                    strcol = "Constituent"
                    If (strFieldValue <> "") Then
                        strret = objdalcom.FuncIsValidConstituent(struniqueid, strFieldValue)
                        If (strret(0) = "0") Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcol)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText, "")
                            strret(1) = strerrmsg
                            strctrlval(0) = "0"
                        End If
                    End If
                    strtable = ""
                    strcol = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""

                    strFieldValue = dsxml.Tables("CUS_tShrAcctMst").Rows(0)("PrdID")
                    strtable = "CUS_tShrAcctMst"
                    strcol = "PrdID"
                    If (strFieldValue <> "") Then
                        strret = objDAL.FuncIsValidProduct(struniqueid, strFieldValue)
                        If (strret(0) = "0") Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcol)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText, "")
                            strret(1) = strerrmsg
                            strctrlval(0) = "0"
                        End If
                    End If

                End If

                strtable = ""
                strcol = ""
                strCaption = ""
                strMsg = ""
                strFieldValue = ""

                ' A non-empty IntroducerID must be a valid customer ID. For NC, MC and GC it is
                ' checked again below together with its branch, and that check uses message V048.
                strFieldValue = dsxml.Tables("CUS_tCusMst").Rows(0)("IntroducerID")
                strtable = "CUS_tCusMst"
                strcol = "IntroducerID"
                If (strFieldValue <> "") Then
                    strret = objdalcom.FuncIsValidCusID(struniqueid, strFieldValue)
                    If (strret(0) = "0") Then
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcol)
                        strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText, "")
                        strret(1) = strerrmsg
                        strctrlval(0) = "0"
                    End If
                End If

                ' The create-style tags NC, MC and GC add the ID proof grid, date-of-birth and
                ' introducer-branch checks.
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                    Dim dsIdProof As New DataSet
                    Dim dsIdProofErr As New DataSet
                    strtable = "CUS_tMemTypes"
                    strcol = "IdShrtDescr"

                    ' The grid arrives as XML nested in a column. It is round-tripped through a
                    ' DataSet, then the Replace chain turns escaped markup back into raw tags and
                    ' quotes. For example, "&amp;quot;" becomes a double quote, and
                    ' "&amp;gt;&amp;#xD;&amp;#xA;" collapses to ">", which drops the escaped line
                    ' break.
                    strIdProofXml = dsxml.Tables("CUS_tMemTypes").Rows(0)("Description_GrdXml")
                    dsIdProof = ObjTTdll.FnXMLToDS(strIdProofXml, "")
                    strIdProofXml = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIdProof), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                    If strIdProofXml <> "" Then
                        strret = objDAL.FuncIsValidIDProof(struniqueid, strIdProofXml)
                        ' Unlike the other DAL checks, this one returns "1" when it found
                        ' problems. Element 1 then holds XML rows with ERRORNO, CTRL and VALUE,
                        ' and each row becomes one message: the text resolved for its code and
                        ' control, followed by the offending value.
                        If strret(0) = "1" Then
                            dsIdProofErr = ObjTTdll.FnXMLToDS(strret(1), "")
                            Dim strErrMsg1 As String
                            For intMsgNo = 0 To dsIdProofErr.Tables(0).Rows.Count - 1
                                strErrMsg1 = objxml.FnGetMsg(dsIdProofErr.Tables(0).Rows(intMsgNo)("ERRORNO"), strlang, dsIdProofErr.Tables(0).Rows(intMsgNo)("CTRL"), strtable, _ScrXmlCaption)
                                strErrMsg1 = strErrMsg1 + " " + dsIdProofErr.Tables(0).Rows(intMsgNo)("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIdProofErr.Tables(0).Rows(intMsgNo)("ERRORNO"), "VALIDATION", strErrMsg1, "")
                            Next
                            ' Setting element 0 to "0" maps the DAL's "1" onto the failure
                            ' convention, so the next test marks the whole validation as failed.
                            strret(0) = "0"
                            strret(1) = strerrmsg
                        End If
                        If strret(0) = "0" Then
                            strctrlval(0) = "0"
                        End If
                    End If
                    strtable = ""
                    strcol = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""


                    Dim dtDOB As Date
                    Dim dtBusnsDate As Date
                    Dim intUnder18 As Integer
                    dtDOB = dsxml.Tables("CUS_tCusMst").Rows(0)("DOB")
                    dtBusnsDate = dsxml.Tables("TBLCONTROL").Rows(0)("BusnsDate")
                    ' Constitution code "17" reverses the usual age rule: V261 is raised when the
                    ' customer is 18 or older. DateDiff in months counts month boundaries crossed,
                    ' so a result of 217 months (DOB on day 20, business date on day 3 of the
                    ' month 217 later) already sets intUnder18 to 0. A result below 216 sets it to
                    ' 1 and passes.
                    If dsxml.Tables("CUS_tCusMst").Rows(0)("ConstCode") = "17" Then
                        If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) >= 216 Then
                            If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) = 216 Then
                                ' At exactly 216 months, intUnder18 0 means the age counts as 18 and
                                ' V261 is raised. The check allows one day early: with a DOB on
                                ' day 15, a business date on day 14 or later fails, and day 13
                                ' passes.
                                If dtBusnsDate.Day >= dtDOB.Day Then
                                    intUnder18 = 0
                                Else
                                    If dtBusnsDate.Day = dtDOB.Day - 1 Then
                                        intUnder18 = 0
                                    Else
                                        intUnder18 = 1
                                    End If

                                End If
                            Else
                                intUnder18 = 0
                            End If
                        Else
                            intUnder18 = 1
                        End If

                        If intUnder18 = 0 Then

                            strtable = "CUS_tCusMst"
                            strcol = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                            strret(1) = strerrmsg
                            strctrlval(0) = "0"

                        End If
                    Else
                        Dim strConstType() As String = New String(2) {}
                        Dim strConstCode As String
                        strConstCode = dsxml.Tables("CUS_tCusMst").Rows(0)("ConstCode")
                        ' For any other constitution code, the type looked up from the DAL decides
                        ' the rule. Element 1 of its result must be "Individual" for the age range
                        ' to apply, and other types skip the DOB check entirely.
                        strConstType = objDAL.FuncConstTypeValidation(struniqueid, strConstCode)
                        If strConstType(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If dtDOB.AddYears(125) <= dtBusnsDate Or dtDOB.AddYears(18) > dtBusnsDate Then
                                strtable = "CUS_tCusMst"
                                strcol = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                strret(1) = strerrmsg
                                strctrlval(0) = "0"

                            End If
                        End If
                    End If

                    strtable = ""
                    strcol = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""

                    strFieldValue = dsxml.Tables("CUS_tCusMst").Rows(0)("IntroducerID")
                    Dim strIntroBrID As String
                    ' The introducer is validated together with the introducer's branch. A failure
                    ' adds V048 with the IntroducerID caption.
                    strIntroBrID = dsxml.Tables("CUS_tCusMst").Rows(0)("IntroBrID")
                    strtable = "CUS_tCusMst"
                    strcol = "IntroducerID"
                    If (strFieldValue <> "") Then
                        strret = objDAL.FuncIsValidIntroId(struniqueid, strFieldValue, strIntroBrID)
                        If (strret(0) = "0") Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcol)
                            strMsg = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strMsgText, "")
                            strret(1) = strerrmsg
                            strctrlval(0) = "0"
                        End If
                    End If
                End If

                strtable = ""
                strcol = ""
                strCaption = ""
                strMsg = ""
                strFieldValue = ""
                ' An employee ID is checked only for WhetherStaff values "TS" or "RS", and only
                ' when the ID is non-empty. A failure adds V002.
                If dsxml.Tables("CUS_tCusMst").Rows(0)("WhetherStaff") = "TS" Or dsxml.Tables("CUS_tCusMst").Rows(0)("WhetherStaff") = "RS" Then

                    strFieldValue = dsxml.Tables("CUS_tCusMst").Rows(0)("EmpId")
                    If (strFieldValue <> "") Then
                        strtable = "CUS_tCusMst"
                        strcol = "EmpId"
                        strret = objDAL.FuncIsValidEmpId(struniqueid, strFieldValue)
                        If (strret(0) = "0") Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcol)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strMsgText = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText, "")
                            strret(1) = strerrmsg
                            strctrlval(0) = "0"
                        End If
                        strtable = ""
                        strcol = ""
                        strCaption = ""
                        strMsg = ""
                    End If
                End If
            End If

            ' Any value other than "0" becomes "-1", including an element that no check ever set,
            ' so callers only ever see "0" or "-1".
            If strctrlval(0) = "0" Then
                strctrlval(0) = "0"
            Else
                strctrlval(0) = "-1"
            End If

            ' The XML is rebuilt from the same collection and DataSet with the accumulated
            ' messages. Callers therefore get the screen data back along with all validation text.
            strctrlval(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return strctrlval
        Catch
            ' Exceptions from parsing, row access or the DAL are rethrown unchanged. No partial
            ' result is returned.
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Checks whether the branch and customer pair in CUS_tCusMst is accepted by Fn_schkExists.
    ''' When the DAL returns "0", a PROCESS-type V017 message is added and element 0 of the result
    ''' is "0". Otherwise element 0 is "-1".
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection, dsxml As DataSet
        Dim strret() As String, strctrlval() As String
        Try
            dsxml = New DataSet
            strctrlval = New String(2) {}
            strret = New String(2) {}
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)

            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            Dim strcusid, strBrid As String
            strBrid = dsxml.Tables("CUS_tCusMst").Rows(0)("BrID")
            ' The lower-case table name still finds CUS_tCusMst, because a DataSet matches table
            ' names without regard to case when only one table fits.
            strcusid = dsxml.Tables("Cus_tCusMst").Rows(0)("CusId")
            strret = objDAL.Fn_schkExists(strUniqueid, strBrid, strcusid)
            If strret(0) = "0" Then
                strret(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strret(1) = strerrmsg
                strret(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            End If
            If strret(0) = "0" Then
                strctrlval(0) = "0"
            Else
                strctrlval(0) = "-1"
            End If
            ' Element 1 is always the rebuilt XML, whatever the DAL returned in its own element 1.
            strctrlval(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return strctrlval
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks for stored records matching the submitted CheckSum, excluding nothing but what the DAL
    ''' does with cusid. When AllowOverride is True, the DAL's array is returned untouched.
    ''' Otherwise a match yields "0" plus a V091 message, and no match yields "-1".
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Dim ColnEntVar() As Collection, dsxml As DataSet, dsXMLtmp As DataSet
        Dim strctrlval() As String, strret() As String
        Try
            dsxml = New DataSet
            dsXMLtmp = New DataSet
            strctrlval = New String(2) {}
            strret = New String(2) {}
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)

            Dim strchksum As String
            ' The checksum is read from row 0 of CUS_tCusMst before the DAL call, so a missing
            ' table or row throws before any lookup.
            strchksum = dsxml.Tables("CUS_tCusMst").Rows(0)("CheckSum")

            strret = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strchksum, cusid)
            ' An empty element 1 from the DAL means no match and gives "-1" without parsing
            ' anything.
            If strret(1) <> "" Then
                dsXMLtmp = ObjTTdll.FnXMLToDS(strret(1), "")
                ' Any returned row counts as a duplicate. For example, one matching row with
                ' AllowOverride False gives element 0 "0" and element 1 the rebuilt XML holding
                ' V091.
                If AllowOverride = False Then
                    If dsXMLtmp.Tables.Count > 0 Then
                        If dsXMLtmp.Tables(0).Rows.Count > 0 Then
                            strret(0) = "0"

                            ' The message text is read in en-US rather than the session language,
                            ' because this function never reads evUsrBrwLang.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            strret(1) = strerrmsg
                            strret(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
                        Else
                            ' With no rows, element 1 keeps the DAL's raw XML rather than a
                            ' rebuilt screen message.
                            strret(0) = "-1"
                        End If
                    Else
                        strret(0) = "-1"
                    End If
                Else
                    ' With the override allowed, the DAL's element 0 and element 1 reach the
                    ' caller as they were returned, and no message is added.
                    Return strret
                End If
            Else
                strret(0) = "-1"
            End If
            Return strret
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Caption XML read by FnReadCaption and FnGetMsg to name the failing field in each message.
    ''' Only FnKeyvaldtn uses it.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
        Get
            Return _ScrXmlCaption
        End Get
    End Property


End Class
End Namespace
