' Validates a customer-master screen's XML request in the business layer before it is saved. Each
' public function parses the request with objxml.FuncGetXMLString into a DataSet and entity
' collections, then checks values through the DAL objects. Each failed check adds a message to
' strerrmsg, and the function returns a string array: element 0 is "0" when a check failed or a
' record was found, otherwise "-1", and element 1 is the XML rebuilt by FuncSetXMLString.
' ScrXmlSchema must be set before any call because parsing uses it, and ScrXmlCaption is used to
' look up field captions for messages. Fields such as mode, strlang and strerrmsg are instance
' state that each call overwrites.
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONO.DAL_CustInfo
Imports WELNONO.WELNONOGEN

Namespace BL_CustInfo
Public Class clsBL_Supplementary
    Dim objErr As New ErrorHandler
    ''' <summary>
    ''' Customer DAL whose lookups (FunCusIDChk, FuncIsValidProduct, FuncIsValidIntroId,
    ''' FuncIsValidEmpId and others) return string arrays; in this class, element 0 equal to "0" is
    ''' treated as a failed check.
    ''' </summary>
    Dim objDAL As New clsDAL_CustomerMaster
    Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    Dim P_CnStr As String
    ''' <summary>
    ''' Caption XML passed to FnReadCaption and FnGetMsg so that messages name the screen's field
    ''' label rather than the column.
    ''' </summary>
    Private _ScrXmlCaption As String
    Dim _ScrXmlSchema As String
#Region "Public Declarations "
    Dim P_strType As String
    Dim ObjWELNONO As New clsWELNONO
    Dim objxml As New clsXMLMessage
    ''' <summary>
    ''' Message text built up by FuncAppendMessage during one call and passed into FuncGetXMLString
    ''' and FuncSetXMLString.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    ''' <summary>
    ''' Set only by the DOB check for ConstCode "17": 0 marks the check as failed, 1 as passed.
    ''' </summary>
    Dim intResult As Integer
    Dim struniqueid As String
    ''' <summary>
    ''' Operation tag taken from evOprtnTag; it chooses which group of checks FnKeyvaldtn runs.
    ''' </summary>
    Dim mode As String
    Dim ObjTTdll As New StrManip
    Dim strlang As String
#End Region
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    Dim strCrtdDtTime As String

    ''' <summary>
    ''' Schema string handed to FuncGetXMLString when each request is parsed.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

#Region "FnKeyValDtn"
    ''' <summary>
    ''' Runs key validations that depend on mode. N, M and V check the branch, and M and V also
    ''' check the customer ID. Every other mode runs the constituent, introducer and staff checks,
    ''' plus ID proof and age checks for NC, MC and GC. Checks do not stop at the first failure, so
    ''' all messages are reported together.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim XmlString As String
            Dim ds As New DataSet
            Dim lstrBrId As String
            Dim lstrCaption As String, lstrMessage As String
            ' Three slots, of which only 0 and 1 are filled. Slot 0 stays Nothing until a check
            ' fails, and the final block maps Nothing to "-1".
            Dim arrstrOutPut(2) As String
            ' Each DAL call replaces this array, so it never carries results from one check into
            ' the next; the message returned comes from strerrmsg.
            Dim arrError(2) As String
            Dim arrCollection() As Collection
            Dim lstrTable As String
            Dim lstrColumn As String
            ' Every later lookup assumes the parsed DataSet holds CUS_tCusMst and TBLCONTROL with
            ' at least one row. If one is missing, the exception is rethrown to the caller.
            objxml.FuncGetXMLString(strxml, arrCollection, ds, strerrmsg, _ScrXmlSchema)

            strScreen = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evOprtnTag")


            'Branch ID Validation
            If mode = "N" Or mode = "M" Or mode = "V" Then
                lstrBrId = ds.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                lstrTable = "CUS_tCusMst"
                lstrColumn = "BrId"
                Dim objDAL_SAMCommon As New DAL_SAMCommon
                Dim lblnValidBrId As Boolean
                ' Checks the customer's branch against the operating branch in TBLCONTROL for the
                ' current screen id.
                lblnValidBrId = objDAL_SAMCommon.FnIsValidBrId(struniqueid, lstrBrId, ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId"), strScreen)
                If lblnValidBrId = False Then
                    ' The caption is inserted into message V025 by FnAssgnMsgParam, so the text
                    ' names the failing field.
                    lstrCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, lstrTable, lstrColumn)
                    lstrMessage = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strVal As String = clsXMLMessage.FnAssgnMsgParam(lstrCaption, lstrMessage)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strVal, "")
                    arrError(1) = strerrmsg
                    arrstrOutPut(0) = "0"
                End If
                ' Cleared so that the next check starts from empty caption and message values.
                lstrTable = ""
                lstrColumn = ""
                lstrCaption = ""
                lstrMessage = ""
            End If
            ' Only modify and view modes check that the customer ID passes FunCusIDChk; its
            ' failure reuses message V025.
            If mode = "M" Or mode = "V" Then

                Dim lstrCode As Object
                lstrCode = ds.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                lstrTable = "CUS_tCusMst"
                lstrColumn = "CusID"
                arrError = objDAL.FunCusIDChk(struniqueid, lstrCode)
                If arrError(0) = "0" Then
                    lstrCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, lstrTable, lstrColumn)
                    lstrMessage = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strVal As String = clsXMLMessage.FnAssgnMsgParam(lstrCaption, lstrMessage)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strVal, "")
                    arrError(1) = strerrmsg
                    arrstrOutPut(0) = "0"
                End If
            End If

            lstrBrId = ""
            '### Constituent validation Starts ###
            If mode <> "N" And mode <> "M" And mode <> "V" Then
                Dim lstrValue As String
                lstrValue = ""
                lstrTable = "TBLCONTROL"
                lstrColumn = "Address"
                ' A blank Address in the control row gives message V001 with the Address caption.
                If ds.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                    lstrCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, lstrTable, lstrColumn)
                    lstrMessage = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    Dim strVal As String = clsXMLMessage.FnAssgnMsgParam(lstrCaption, lstrMessage)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", strVal, "")
                    arrError(1) = strerrmsg
                    arrstrOutPut(0) = "0"
                End If
                ' A blank ConstCode skips the constitution lookup instead of failing it.
                lstrValue = ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                lstrTable = "CUS_tCusMst"
                lstrColumn = "ConstCode"
                If lstrValue <> "" Then
                    arrError = objdalcom.FuncIsValidConstitution(struniqueid, lstrValue)
                    If arrError(0) = "0" Then
                        lstrCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, lstrTable, lstrColumn)
                        lstrMessage = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strVal As String = clsXMLMessage.FnAssgnMsgParam(lstrCaption, lstrMessage)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strVal, "")
                        arrError(1) = strerrmsg
                        arrstrOutPut(0) = "0"
                    End If
                End If

                ' Only a "Member" customer has its share-account row checked: first Constituent,
                ' then PrdID. Both failures use message V002.
                If ds.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then
                    lstrTable = ""
                    lstrColumn = ""
                    lstrCaption = ""
                    lstrMessage = ""
                    lstrValue = ""

                    lstrValue = ds.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                    lstrTable = "CUS_tShrAcctMst"
                    lstrColumn = "Constituent"
                    If lstrValue <> "" Then
                        arrError = objdalcom.FuncIsValidConstituent(struniqueid, lstrValue)
                        If arrError(0) = "0" Then
                            lstrCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, lstrTable, lstrColumn)
                            lstrMessage = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strVal As String = clsXMLMessage.FnAssgnMsgParam(lstrCaption, lstrMessage)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strVal, "")
                            arrError(1) = strerrmsg
                            arrstrOutPut(0) = "0"
                        End If
                    End If
                    lstrTable = ""
                    lstrColumn = ""
                    lstrCaption = ""
                    lstrMessage = ""
                    lstrValue = ""
                    lstrValue = ds.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                    lstrTable = "CUS_tShrAcctMst"
                    lstrColumn = "PrdID"
                    If lstrValue <> "" Then
                        arrError = objDAL.FuncIsValidProduct(struniqueid, lstrValue)
                        If arrError(0) = "0" Then
                            lstrCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, lstrTable, lstrColumn)
                            lstrMessage = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strVal As String = clsXMLMessage.FnAssgnMsgParam(lstrCaption, lstrMessage)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strVal, "")
                            arrError(1) = strerrmsg
                            arrstrOutPut(0) = "0"
                        End If
                    End If

                End If

                lstrTable = ""
                lstrColumn = ""
                lstrCaption = ""
                lstrMessage = ""
                lstrValue = ""

                ' A non-blank introducer must be a valid customer ID. For NC, MC and GC it is
                ' checked again below together with its branch.
                lstrValue = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                lstrTable = "CUS_tCusMst"
                lstrColumn = "IntroducerID"
                If lstrValue <> "" Then
                    arrError = objdalcom.FuncIsValidCusID(struniqueid, lstrValue)
                    If arrError(0) = "0" Then
                        lstrCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, lstrTable, lstrColumn)
                        lstrMessage = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strVal As String = clsXMLMessage.FnAssgnMsgParam(lstrCaption, lstrMessage)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strVal, "")
                        arrError(1) = strerrmsg
                        arrstrOutPut(0) = "0"
                    End If
                End If

                ' Create, modify and GC tags also validate ID proofs, age and the introducer's
                ' branch.
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then

                    Dim lobjDataSet As New DataSet
                    Dim dsIDProofErr As New DataSet
                    lstrTable = "CUS_tMemTypes"
                    lstrColumn = "IdShrtDescr"
                    Dim strcomXml As String
                    ' Description_GrdXml holds a grid serialised as an XML string. It is loaded
                    ' into a DataSet and written back so it can be unescaped before it is sent to
                    ' the DAL.
                    strcomXml = ds.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                    lobjDataSet = ObjTTdll.FnXMLToDS(strcomXml, "")
                    ' Nested Replace calls run from the innermost outwards: &lt; and &gt; become
                    ' angle brackets, &amp;quot; becomes a double quote, &amp;lt; becomes <, and
                    ' the sequence &amp;gt; followed by escaped CR LF becomes >.
                    strcomXml = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(lobjDataSet), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                    If strcomXml <> "" Then
                        ' Here the convention is reversed: element 0 "1" means errors were found,
                        ' and element 1 is XML whose rows carry ERRORNO, CTRL and VALUE.
                        arrError = objDAL.FuncIsValidIDProof(struniqueid, strcomXml)
                        If arrError(0) = "1" Then
                            dsIDProofErr = ObjTTdll.FnXMLToDS(arrError(1), "")
                            ' Each error row becomes one message built from FnGetMsg for that
                            ' error number and control, followed by the offending VALUE. The error
                            ' number is also used as the message code.
                            For intA As Integer = 0 To dsIDProofErr.Tables(0).Rows.Count - 1

                                lstrMessage = objxml.FnGetMsg(dsIDProofErr.Tables(0).Rows(intA).Item("ERRORNO"), strlang, dsIDProofErr.Tables(0).Rows(intA).Item("CTRL"), lstrTable, _ScrXmlCaption)
                                lstrMessage = lstrMessage + " " + dsIDProofErr.Tables(0).Rows(intA).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIDProofErr.Tables(0).Rows(intA).Item("ERRORNO"), "VALIDATION", lstrMessage, "")
                            Next intA
                            ' Set to "0" so that the check below marks the whole result as failed.
                            arrError(0) = "0"
                            arrError(1) = strerrmsg
                        End If
                        If arrError(0) = "0" Then
                            arrstrOutPut(0) = "0"
                        End If
                    End If

                    lstrTable = ""
                    lstrColumn = ""
                    lstrCaption = ""
                    lstrMessage = ""
                    lstrValue = ""
                    Dim dtDOB As Date
                    Dim dtBusnsDate As Date

                    ' Both values are converted to Date on assignment. A DOB that is null or not a
                    ' date raises an exception, which is rethrown.
                    dtDOB = ds.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                    dtBusnsDate = ds.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")

                    ' ConstCode "17" fails once the customer counts as 18. At 216 month
                    ' boundaries, it fails if the business day is on or after the DOB day, or
                    ' exactly one day before it. For example, with a DOB on day 15, a business
                    ' date 216 months later on day 14 fails, while day 13 passes. Beyond 216
                    ' months it always fails, and below 216 it passes.
                    If ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then
                        If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) >= 216 Then
                            If DateDiff(DateInterval.Month, dtDOB, dtBusnsDate) = 216 Then
                                If dtBusnsDate.Day >= dtDOB.Day Then
                                    intResult = 0
                                ElseIf dtBusnsDate.Day = dtDOB.Day - 1 Then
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
                        ' Message V261 is appended as read from resources, without a caption
                        ' parameter.
                        If intResult = 0 Then
                            lstrTable = "CUS_tCusMst"
                            lstrColumn = "DOB"
                            lstrMessage = ObjTTdll.FNReadResource("V261", strlang, "MSG")
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", lstrMessage, "")
                            arrError(1) = strerrmsg
                            arrstrOutPut(0) = "0"
                        End If
                    Else

                        Dim arrConst(2) As String
                        Dim strConst As String
                        strConst = ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                        ' Element 1 of the returned array gives the constitution type; only
                        ' "Individual" gets the adult age range check below.
                        arrConst = objDAL.FuncConstTypeValidation(struniqueid, strConst)
                        If arrConst(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If dtDOB.AddYears(125) <= dtBusnsDate Or dtDOB.AddYears(18) > dtBusnsDate Then
                                lstrTable = "CUS_tCusMst"
                                lstrColumn = "DOB"
                                lstrMessage = ObjTTdll.FNReadResource("V261", strlang, "MSG")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", lstrMessage, "")
                                arrError(1) = strerrmsg
                                arrstrOutPut(0) = "0"
                            End If

                        End If

                    End If


                    lstrTable = ""
                    lstrColumn = ""
                    lstrCaption = ""
                    lstrMessage = ""
                    lstrValue = ""

                    Dim strData As String
                    lstrValue = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    Dim lstrIntroBrId As String
                    ' The introducer's branch is sent along with the ID, and a failure here uses
                    ' message V048 instead of V002.
                    lstrIntroBrId = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                    lstrTable = "CUS_tCusMst"
                    lstrColumn = "IntroducerID"
                    If lstrValue <> "" Then
                        arrError = objDAL.FuncIsValidIntroId(struniqueid, lstrValue, lstrIntroBrId)
                        If arrError(0) = "0" Then
                            lstrCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, lstrTable, lstrColumn)
                            lstrMessage = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            Dim strVal As String = clsXMLMessage.FnAssgnMsgParam(lstrCaption, lstrMessage)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strVal, "")
                            arrError(1) = strerrmsg
                            arrstrOutPut(0) = "0"
                        End If
                    End If
                End If
                lstrTable = ""
                lstrColumn = ""
                lstrCaption = ""
                lstrMessage = ""
                lstrValue = ""


                ' Only staff flags "TS" and "RS" require an employee ID check, and only when EmpId
                ' is non-blank.
                If ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                    lstrValue = ds.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                    If lstrValue <> "" Then
                        lstrTable = "CUS_tCusMst"
                        lstrColumn = "EmpId"
                        arrError = objDAL.FuncIsValidEmpId(struniqueid, lstrValue)
                        If arrError(0) = "0" Then
                            lstrCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, lstrTable, lstrColumn)
                            lstrMessage = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strVal As String = clsXMLMessage.FnAssgnMsgParam(lstrCaption, lstrMessage)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strVal, "")
                            arrError(1) = strerrmsg
                            arrstrOutPut(0) = "0"
                        End If
                        lstrTable = ""
                        lstrColumn = ""
                        lstrCaption = ""
                        lstrMessage = ""
                    End If
                End If

            End If

            ' Collapses the outcome: "0" if any check failed, and "-1" otherwise, including when
            ' slot 0 was never set.
            If arrstrOutPut(0) = "0" Then
                arrstrOutPut(0) = "0"
            Else
                arrstrOutPut(0) = "-1"
            End If

            ' Rebuilds the response XML from the parsed collections, the DataSet and the
            ' accumulated messages.
            arrstrOutPut(1) = objxml.FuncSetXMLString(arrCollection, ds, strerrmsg)
            Return arrstrOutPut
        Catch ex As Exception
            ' Rethrows with the original stack trace so the caller sees the original failure.
            Throw
        End Try
    End Function
#End Region

#Region "FnChkExists"

    ''' <summary>
    ''' Asks Fn_schkExists whether a record already exists for the request's branch and customer ID.
    ''' When the DAL returns "0", message V017 is added as a PROCESS message and slot 0 of the
    ''' result is "0"; any other result gives "-1".
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim XmlString As String
            Dim lstrBrId As String, lstrGLAcctCode As String
            Dim lstrCaption As String, lstrMessage As String
            Dim arrstrOutPut(2) As String
            Dim arrError(2) As String
            Dim ds As New DataSet
            Dim arrCollection() As Collection

            objxml.FuncGetXMLString(strxml, arrCollection, ds, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(arrCollection, "evOprtnTag")

            lstrBrId = ds.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            Dim lstrcusid As String
            ' DataSet table lookup by name ignores case when no other table differs only by case,
            ' so "Cus_tCusMst" resolves to the same table as above.
            lstrcusid = ds.Tables("Cus_tCusMst").Rows(0).Item("CusId")
            arrError = objDAL.Fn_schkExists(strUniqueid, lstrBrId, lstrcusid)

            If arrError(0) = "0" Then
                arrError(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                arrError(1) = strerrmsg
                arrError(1) = objxml.FuncSetXMLString(arrCollection, ds, strerrmsg)

            End If

            If arrError(0) = "0" Then
                arrstrOutPut(0) = "0"
            Else
                arrstrOutPut(0) = "-1"
            End If
            ' The output XML is always rebuilt here, so it includes V017 when that message was
            ' appended.
            arrstrOutPut(1) = objxml.FuncSetXMLString(arrCollection, ds, strerrmsg)

            Return arrstrOutPut

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Checks whether the record's CheckSum already belongs to another customer, with cusid passed
    ''' to the DAL query. It returns the DAL array itself rather than a fresh output array.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim XmlString As String
            Dim strCheckSum As String
            Dim lstrCaption As String, lstrMessage As String
            Dim arrstrOutPut(2) As String
            Dim arrError(2) As String
            Dim ds As New DataSet
            Dim dsResult As New DataSet
            Dim arrCollection() As Collection
            objxml.FuncGetXMLString(strxml, arrCollection, ds, strerrmsg, _ScrXmlSchema)
            ' Unlike the other functions, this one reads no event fields, so mode and strlang are
            ' left as the previous call set them.
            strCheckSum = ds.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")
            arrError = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strCheckSum, cusid)
            If arrError(1) <> "" Then
                ' Element 1 of the DAL result is XML; it is parsed here only to count matching
                ' rows.
                dsResult = ObjTTdll.FnXMLToDS(arrError(1), "")

                ' Without override, any row in the first table counts as a duplicate: element 0
                ' becomes "0" and message V091 is added as a BREXCEPTIONS entry. No tables or no
                ' rows gives "-1".
                If Not AllowOverride Then
                    If dsResult.Tables.Count > 0 Then
                        If dsResult.Tables(0).Rows.Count > 0 Then
                            arrError(0) = "0"
                            ' The message is always read in en-US, whatever the user's language.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            arrError(1) = strerrmsg
                            arrError(1) = objxml.FuncSetXMLString(arrCollection, ds, strerrmsg)
                        Else
                            arrError(0) = "-1"
                        End If
                    Else
                        arrError(0) = "-1"
                    End If
                ElseIf AllowOverride Then
                    ' With override, the DAL result is returned unchanged, and its element 0 is
                    ' whatever the DAL set.
                    Return arrError
                End If
            Else
                ' An empty result from the DAL counts as no duplicate.
                arrError(0) = "-1"
            End If
            ' On the "-1" paths, element 1 still holds the DAL's XML rather than a rebuilt
            ' response.
            Return arrError
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Caption XML used when a message needs a field label; set it before calling FnKeyvaldtn.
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
