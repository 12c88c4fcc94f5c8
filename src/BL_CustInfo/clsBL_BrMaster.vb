' Validates a customer-master screen request before it is saved. Each public method unpacks the
' XML request into envelope values (menu, user, dates, language, operation tag) and a DataSet of
' screen tables. It then runs data-access checks on the first row of those tables and appends a
' localized message for each failure. The method returns a two-slot result: a status flag, and the
' request XML rebuilt with the accumulated messages. ScrXmlSchema is used to parse the request and
' ScrXmlCaption to look up field captions, so both are set before the checks run.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports WELNONO.DAL_WELNONO
Imports WELNONO.BL_CustInfo
Imports WELNONO.DAL_CustInfo
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.WELNONOGEN

Namespace BL_CustInfo
Public Class clsBL_BrMaster

    ''' <summary>
    ''' Data-access object for customer-master lookups: customer ID, product, ID proof, introducer,
    ''' employee, constitution type, existence and checksum.
    ''' </summary>
    Private objErr As New ErrorHandler
    Private objDAL As New clsDAL_CustomerMaster
    ''' <summary>
    ''' Shared lookup helpers for constitution, constituent and customer ID checks.
    ''' </summary>
    Private objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    Private P_CnStr As String
    Public Property ScrXmlSchema() As String
    Private P_strType As String

    Private ObjWELNONO As New clsWELNONO
    Private objxml As New clsXMLMessage
    Private strerrmsg As String
    Private objWELNONOGEN As New clsWELNONOGEN

    ''' <summary>
    ''' Envelope values held at class level. FnKeyvaldtn and FnChkExists overwrite them on every
    ''' call, so they reflect only the most recent request. FnChkSum does not refresh them.
    ''' </summary>
    Private strScreen, strcrtdby, strcrtddt As String
    Private intResult As Integer
    Private struniqueid As String
    Private mode As String
    Private ObjTTdll As New StrManip
    Private strlang As String
    Private dsxml As DataSet
    Private strscreenxml As String
    Private intA As Integer
    Private strCrtdDtTime As String
    ''' <summary>
    ''' Runs the key-field validations chosen by the operation tag. It returns slot 0 as "0" if any
    ''' check failed and "-1" otherwise. Slot 1 holds the rebuilt XML carrying every appended
    ''' VALIDATION message.
    ''' </summary>
    Public Function FnKeyvaldtn(struniqueid As String, strxml As String) As String()
        Try
            Dim colEntity() As Collection
            Dim dsxml As New DataSet
            Dim strmsg(2) As String
            Dim strtablename As String
            Dim strcol As String
            Dim strval As String
            Dim strCaption As String
            Dim strMsgtxt As String
            Dim strResult(2) As String

            ' Fills colEntity with the envelope fields and dsxml with the screen tables, parsed
            ' against ScrXmlSchema. Every later lookup reads row 0 of these tables.
            objxml.FuncGetXMLString(strxml, colEntity, dsxml, strerrmsg, Me.ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(colEntity, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colEntity, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colEntity, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colEntity, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colEntity, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colEntity, "evOprtnTag")

            ' Tags N, M and V only check that the entered branch is valid for the operator's
            ' branch. M and V also check the customer ID. Any other tag skips both and runs the
            ' detailed field checks below.
            If mode = "N" Or mode = "M" Or mode = "V" Then
                strval = dsxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                strtablename = "CUS_tCusMst"
                strcol = "BrId"
                Dim objsam As New DAL_SAMCommon
                Dim resval As Boolean
                Dim strBrId As String
                strBrId = dsxml.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                resval = objsam.FnIsValidBrId(struniqueid, strval, strBrId, strScreen)
                If resval = False Then
                    strCaption = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, strtablename, strcol)
                    strMsgtxt = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgtxt))
                    strmsg(1) = strerrmsg
                    strResult(0) = "0"
                End If
                ' Working variables are cleared between checks so that a caption or table name
                ' from one check cannot carry into the next message.
                strtablename = ""
                strcol = ""
                strCaption = ""
                strMsgtxt = ""
            End If
            'Customer ID
            If mode = "M" Or mode = "V" Then
                Dim vcusid As Object
                vcusid = dsxml.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                strtablename = "CUS_tCusMst"
                strcol = "CusID"

                ' The DAL call replaces the whole strmsg array. Slot 0 equal to "0" is read as a
                ' failed lookup.
                strmsg = objDAL.FunCusIDChk(struniqueid, vcusid)

                If strmsg(0) = "0" Then
                    strCaption = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, strtablename, strcol)
                    strMsgtxt = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgtxt))
                    strmsg(1) = strerrmsg
                    strResult(0) = "0"
                End If
            End If

            strval = ""
            ' Reached for every tag except N, M and V, including NC, MC and GC, which also get the
            ' ID-proof, age and introducer-branch checks further down.
            If Not mode = "N" And Not mode = "M" And Not mode = "V" Then
                strval = ""
                strtablename = "TBLCONTROL"
                strcol = "Address"
                If dsxml.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                    strCaption = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, strtablename, strcol)
                    strMsgtxt = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgtxt))
                    strmsg(1) = strerrmsg
                    strResult(0) = "0"
                End If

                'Constitution Type
                strval = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                strtablename = "CUS_tCusMst"
                strcol = "ConstCode"
                ' Optional fields are checked only when non-empty, so a blank constitution code
                ' produces no message here.
                If Not strval = "" Then

                    strmsg = objdalcom.FuncIsValidConstitution(struniqueid, strval)
                    If strmsg(0) = "0" Then
                        strCaption = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, strtablename, strcol)
                        strMsgtxt = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgtxt))
                        strmsg(1) = strerrmsg
                        strResult(0) = "0"
                    End If
                End If

                ' Share-account fields are read only for the "Member" customer type. For other
                ' types the CUS_tShrAcctMst row is never touched.
                If dsxml.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then
                    strtablename = ""
                    strcol = ""
                    strCaption = ""
                    strMsgtxt = ""
                    strval = ""

                    strval = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                    strtablename = "CUS_tShrAcctMst"
                    strcol = "Constituent"
                    If Not strval = "" Then
                        strmsg = objdalcom.FuncIsValidConstituent(struniqueid, strval)
                        If strmsg(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, strtablename, strcol)
                            strMsgtxt = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgtxt))
                            strmsg(1) = strerrmsg
                            strResult(0) = "0"
                        End If
                    End If
                    strtablename = ""
                    strcol = ""
                    strCaption = ""
                    strMsgtxt = ""
                    strval = ""
                    strval = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                    strtablename = "CUS_tShrAcctMst"
                    strcol = "PrdID"
                    If Not strval = "" Then
                        strmsg = objDAL.FuncIsValidProduct(struniqueid, strval)
                        If strmsg(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, strtablename, strcol)
                            strMsgtxt = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgtxt))
                            strmsg(1) = strerrmsg
                            strResult(0) = "0"
                        End If
                    End If
                End If
                strtablename = ""
                strcol = ""
                strCaption = ""
                strMsgtxt = ""
                strval = ""
                ' This check on the introducer goes through the common customer-ID lookup (message
                ' V002). The NC/MC/GC block repeats it against the introducer's branch (message
                ' V048).
                strval = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                strtablename = "CUS_tCusMst"
                strcol = "IntroducerID"
                If Not strval = "" Then
                    strmsg = objdalcom.FuncIsValidCusID(struniqueid, strval)
                    If strmsg(0) = "0" Then
                        strCaption = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, strtablename, strcol)
                        strMsgtxt = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgtxt))
                        strmsg(1) = strerrmsg
                        strResult(0) = "0"
                    End If
                End If

                If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                    'ID_Proof
                    Dim dsIDProofXml As New DataSet
                    Dim dsIDProofVal As New DataSet
                    Dim strIDProof As String
                    strtablename = "CUS_tMemTypes"
                    strcol = "IdShrtDescr"
                    strIDProof = dsxml.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                    ' The ID-proof grid arrives as an XML string inside a single cell. It is
                    ' loaded into a DataSet and serialized again before being unescaped.
                    dsIDProofXml = ObjTTdll.FnXMLToDS(strIDProof)
                    ' Escaped markup is turned back into raw XML before it goes to the database,
                    ' so "&lt;Row&gt;" becomes "<Row>". An escaped ">" followed by an escaped CR
                    ' LF collapses to a single ">".
                    strIDProof = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIDProofXml), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                    If Not strIDProof = "" Then
                        strmsg = objDAL.FuncIsValidIDProof(struniqueid, strIDProof)
                        ' For this call, "1" means the DAL found problems and returned them as XML
                        ' rows holding ERRORNO, CTRL and VALUE. Each row becomes its own message,
                        ' with VALUE appended after the text. Slot 0 is then forced to "0" so the
                        ' check below marks the request as failed.
                        If strmsg(0) = "1" Then
                            dsIDProofVal = ObjTTdll.FnXMLToDS(strmsg(1))
                            For intRow As Integer = 0 To dsIDProofVal.Tables(0).Rows.Count - 1
                                strMsgtxt = objxml.FnGetMsg(dsIDProofVal.Tables(0).Rows(intRow).Item("ERRORNO"), strlang, dsIDProofVal.Tables(0).Rows(intRow).Item("CTRL"), strtablename, Me.ScrXmlCaption)
                                strMsgtxt = strMsgtxt + " " + dsIDProofVal.Tables(0).Rows(intRow).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIDProofVal.Tables(0).Rows(intRow).Item("ERRORNO"), "VALIDATION", strMsgtxt)
                            Next
                            strmsg(0) = "0"
                            strmsg(1) = strerrmsg
                        End If
                        If strmsg(0) = "0" Then
                            strResult(0) = "0"
                        End If
                    End If
                    strtablename = ""
                    strcol = ""
                    strCaption = ""
                    strMsgtxt = ""
                    strval = ""
                    'Check age is 18 or greater ans less than 125 years

                    Dim dtDOB, dtBusinessDt As Date
                    Dim intUnder18 As Integer
                    Dim strConstCode As String
                    Dim strConstType() As String
                    dtDOB = dsxml.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                    dtBusinessDt = dsxml.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")
                    If dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then
                        ' DateDiff by month counts calendar month boundaries crossed and ignores
                        ' the day. 216 months is 18 × 12, so when the difference is exactly 216
                        ' the day of the month is compared to settle the case.
                        If DateDiff(DateInterval.Month, dtDOB, dtBusinessDt) >= 216 Then
                            If DateDiff(DateInterval.Month, dtDOB, dtBusinessDt) = 216 Then
                                If dtBusinessDt.Day >= dtDOB.Day Then
                                    intUnder18 = 0
                                ElseIf dtBusinessDt.Day = dtDOB.Day - 1 Then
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
                        If intUnder18 = 0 Then
                            strtablename = "CUS_tCusMst"
                            strcol = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                            strmsg(1) = strerrmsg
                            strResult(0) = "0"
                        End If
                    Else
                        ReDim strConstType(2)
                        strConstCode = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                        ' The constitution code is looked up to get its type in slot 1. Only the
                        ' type "Individual" gets the age-range check.
                        strConstType = objDAL.FuncConstTypeValidation(struniqueid, strConstCode)
                        If strConstType(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If dtDOB.AddYears(125) <= dtBusinessDt Or dtDOB.AddYears(18) > dtBusinessDt Then
                                strtablename = "CUS_tCusMst"
                                strcol = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                                strmsg(1) = strerrmsg
                                strResult(0) = "0"
                            End If
                        End If
                    End If

                    strtablename = ""
                    strcol = ""
                    strCaption = ""
                    strMsgtxt = ""
                    strval = ""

                    strval = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    Dim strIntroBrID As String
                    ' The introducer's branch is passed along so the introducer ID is validated
                    ' within that branch.
                    strIntroBrID = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                    strtablename = "CUS_tCusMst"
                    strcol = "IntroducerID"
                    If Not strval = "" Then
                        strmsg = objDAL.FuncIsValidIntroId(struniqueid, strval, strIntroBrID)
                        If strmsg(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, strtablename, strcol)
                            strMsgtxt = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgtxt))
                            strmsg(1) = strerrmsg
                            strResult(0) = "0"
                        End If
                    End If
                End If
                strtablename = ""
                strcol = ""
                strCaption = ""
                strMsgtxt = ""
                strval = ""
                ' The employee ID is checked only when WhetherStaff is "TS" or "RS" and an ID was
                ' entered.
                If dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                    strval = dsxml.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                    If Not strval = "" Then
                        strtablename = "CUS_tCusMst"
                        strcol = "EmpId"
                        strmsg = objDAL.FuncIsValidEmpId(struniqueid, strval)
                        If strmsg(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, strtablename, strcol)
                            strMsgtxt = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgtxt))
                            strmsg(1) = strerrmsg
                            strResult(0) = "0"
                        End If
                        strtablename = ""
                        strcol = ""
                        strCaption = ""
                        strMsgtxt = ""
                    End If
                End If
            End If
            ' strResult(0) stays Nothing unless some check set it to "0". Any failure therefore
            ' gives "0", and a clean run gives "-1".
            If strResult(0) = "0" Then
                strResult(0) = "0"
            Else
                strResult(0) = "-1"
            End If
            ' The rebuilt XML carries the parsed entity, the tables and every message appended
            ' during this call.
            strResult(1) = objxml.FuncSetXMLString(colEntity, dsxml, strerrmsg)
            Return strResult
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Asks the DAL whether the given branch and customer ID pair already exists. A "0" answer adds
    ''' message V017 under PROCESS, and the method returns "0" with the rebuilt XML; otherwise it
    ''' returns "-1".
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim colEntity() As Collection
            Dim dsxml As New DataSet
            Dim strmsg(2), strResult(2) As String
            Dim strBrId As String
            Dim strCusId As String
            objxml.FuncGetXMLString(strxml, colEntity, dsxml, strerrmsg, Me.ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(colEntity, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colEntity, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colEntity, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colEntity, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colEntity, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colEntity, "evOprtnTag")

            strBrId = dsxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            ' The table name differs in case from the earlier lookup. The DataSet still resolves
            ' it, because table lookup by name ignores case when only one table matches.
            strCusId = dsxml.Tables("Cus_tCusMst").Rows(0).Item("CusId")
            strmsg = objDAL.Fn_schkExists(strUniqueid, strBrId, strCusId)
            If strmsg(0) = "0" Then
                strmsg(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"))
                strmsg(1) = strerrmsg
                strmsg(1) = objxml.FuncSetXMLString(colEntity, dsxml, strerrmsg)
            End If

            If strmsg(0) = "0" Then
                strResult(0) = "0"
            Else
                strResult(0) = "-1"
            End If
            strResult(1) = objxml.FuncSetXMLString(colEntity, dsxml, strerrmsg)
            Return strResult
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks up other records sharing the screen's checksum, passing cusid to the DAL. With
    ''' AllowOverride False, any matching row blocks the save with V091. With AllowOverride True,
    ''' the DAL's array is returned unchanged.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim colEntity() As Collection
            Dim dsxml, dsTempXml As New DataSet
            Dim strmsg(2), strResult(2) As String
            Dim strCheckSum As String
            objxml.FuncGetXMLString(strxml, colEntity, dsxml, strerrmsg, Me.ScrXmlSchema)
            strCheckSum = dsxml.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")
            ' Slot 1 of the reply holds XML of matching records. An empty string means nothing
            ' matched, and the result is "-1".
            strmsg = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strCheckSum, cusid)
            If Not strmsg(1) = "" Then
                dsTempXml = ObjTTdll.FnXMLToDS(strmsg(1))
                ' Example: if the DAL returns XML with one row and AllowOverride is False, the
                ' result is {"0", rebuilt XML carrying V091}. If that XML has no tables or no
                ' rows, slot 0 becomes "-1".
                If AllowOverride = False Then
                    If dsTempXml.Tables.Count > 0 Then
                        If dsTempXml.Tables(0).Rows.Count > 0 Then
                            strmsg(0) = "0"
                            ' The V091 text is always read in en-US rather than the user's
                            ' language. Unlike the other messages, it is filed under BREXCEPTIONS.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"))
                            strmsg(1) = strerrmsg
                            strmsg(1) = objxml.FuncSetXMLString(colEntity, dsxml, strerrmsg)
                        Else
                            strmsg(0) = "-1"
                        End If
                    Else
                        strmsg(0) = "-1"
                    End If
                Else
                    ' With an override allowed, the caller gets the DAL reply as is, including its
                    ' own slot 0 and the matching-records XML.
                    If AllowOverride = True Then
                        Return strmsg
                    Else
                        strmsg(0) = "-1"
                    End If
                End If
            Else
                strmsg(0) = "-1"
            End If
            Return strmsg
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Caption source used by FnReadCaption and FnGetMsg to label the failing field in each
    ''' message.
    ''' </summary>
    Public Property ScrXmlCaption() As String
End Class
End Namespace
