' Validates a customer-master screen submission that arrives as XML, through three public
' functions. Each one parses the XML with FuncGetXMLString against the ScrXmlSchema property, runs
' checks through data-access classes, and returns a string array whose element 0 is a status flag.
' Failure messages are built from a caption looked up in ScrXmlCaption plus a localized resource
' text, and are gathered in the strerrmsg field through FuncAppendMessage. FnKeyvaldtn and
' FnChkExists put the re-serialized XML, carrying those messages, in element 1. FnChkSum may
' instead hand back the data-access result as it came. Both properties should be set before any
' function is called.
Imports WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
Imports WELNONOFRW.FRW.TTXMLMessage
Namespace BL_CustInfo
Public Class clsBL_SurrenderLev
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objDAL As New WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
    Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
    Dim P_CnStr As String
    Dim _ScrXmlSchema As String
    Dim P_strType As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Shared by all three functions. Each FuncAppendMessage call takes the current text and
    ''' returns it with one more message, so the messages build up here rather than in arrError.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    ''' <summary>
    ''' Operation tag read from evOprtnTag. It decides which branch of FnKeyvaldtn runs.
    ''' </summary>
    Dim mode As String
    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strlang As String
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    Dim strCrtdDtTime As String
    ''' <summary>
    ''' Schema handed to FuncGetXMLString when each function parses its input, so it must be
    ''' assigned first.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Runs the key and field checks that fit the operation tag. On return, arrKey(0) is "0" if any
    ''' check failed and "-1" otherwise, and arrKey(1) is the XML with all appended messages. arrKey
    ''' is declared with upper bound 2, so it has three slots, and the third is never set.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsxml As New DataSet
            Dim arrKey(2) As String
            Dim arrError(2) As String
            Dim arrxml() As Collection = Nothing
            ' Fills arrxml, the context collections, and dsxml, the screen tables, from the
            ' incoming XML. Every lookup below reads one of the two.
            objxml.FuncGetXMLString(strxml, arrxml, dsxml, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(arrxml, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(arrxml, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(arrxml, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(arrxml, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(arrxml, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(arrxml, "evOprtnTag")
            Dim strValue, strTable, strField, strCaption, strVal As String
            ' Tags N, M and V check only keys. The customer's branch is tested against the
            ' operator's branch from TBLCONTROL and the screen id, and a failure adds V025 with
            ' the BrId caption.
            If mode = "N" Or mode = "M" Or mode = "V" Then
                strValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                strTable = "CUS_tCusMst"
                strField = "BrId"
                Dim objChkValid As New DAL_SAMCommon
                Dim strOprBrId As String = dsxml.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                Dim blnValidBrId As Boolean = objChkValid.FnIsValidBrId(struniqueid, strValue, strOprBrId, strScreen)
                If Not blnValidBrId Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                    strVal = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strmsginfo = clsXMLMessage.FnAssgnMsgParam(strCaption, strVal)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strmsginfo, "")
                    arrError(1) = strerrmsg
                    arrKey(0) = "0"
                End If
                strTable = ""
                strField = ""
                strCaption = ""
                strVal = ""
            End If
            ' Modify and view also need an existing customer. arrError is replaced by the
            ' FunCusIDChk result, and "0" in its first slot adds V025 for CusID.
            If mode = "M" Or mode = "V" Then
                Dim strCusId As Object
                strCusId = dsxml.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                strTable = "CUS_tCusMst"
                strField = "CusID"
                arrError = objDAL.FunCusIDChk(struniqueid, strCusId)
                If arrError(0) = "0" Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                    strVal = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    Dim strmsginfo = clsXMLMessage.FnAssgnMsgParam(strCaption, strVal)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strmsginfo, "")
                    arrError(1) = strerrmsg
                    arrKey(0) = "0"
                End If
            End If
            strValue = ""
            ' Any other tag gets full field validation. This branch reads row 0 of CUS_tCusMst and
            ' TBLCONTROL, and for members also row 0 of CUS_tShrAcctMst.
            If mode <> "N" And mode <> "M" And mode <> "V" Then
                strValue = ""

                strTable = "TBLCONTROL"
                strField = "Address"
                ' An empty control-table Address is reported as V001, the message used here for a
                ' blank field.
                If dsxml.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                    strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                    strVal = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strVal), "")
                    arrError(1) = strerrmsg
                    arrKey(0) = "0"
                End If
                strValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                strTable = "CUS_tCusMst"
                strField = "ConstCode"
                ' A blank constitution code skips its lookup. Otherwise FuncIsValidConstitution
                ' returning "0" adds V002.
                If strValue <> "" Then
                    arrError = objdalcom.FuncIsValidConstitution(struniqueid, strValue)
                    If arrError(0) = "0" Then
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                        strVal = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strmsginfo = clsXMLMessage.FnAssgnMsgParam(strCaption, strVal)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsginfo, "")
                        arrError(1) = strerrmsg
                        arrKey(0) = "0"
                    End If
                End If
                ' Only a customer of type Member has its share-account Constituent and product
                ' validated. Each is skipped when blank.
                If dsxml.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then
                    strTable = ""
                    strField = ""
                    strCaption = ""
                    strVal = ""
                    strValue = ""
                    strValue = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                    strTable = "CUS_tShrAcctMst"
                    strField = "Constituent"
                    If strValue <> "" Then
                        arrError = objdalcom.FuncIsValidConstituent(struniqueid, strValue)
                        If arrError(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                            strVal = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strmsginfo = clsXMLMessage.FnAssgnMsgParam(strCaption, strVal)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsginfo, "")
                            arrError(1) = strerrmsg
                            arrKey(0) = "0"
                        End If
                    End If
                    strTable = ""
                    strField = ""
                    strCaption = ""
                    strVal = ""
                    strValue = ""
                    strValue = dsxml.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")

                    strTable = "CUS_tShrAcctMst"
                    strField = "PrdID"
                    If strValue <> "" Then
                        arrError = objDAL.FuncIsValidProduct(struniqueid, strValue)
                        If arrError(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                            strVal = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strmsginfo = clsXMLMessage.FnAssgnMsgParam(strCaption, strVal)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsginfo, "")
                            arrError(1) = strerrmsg
                            arrKey(0) = "0"
                        End If
                    End If
                End If
                strTable = ""
                strField = ""
                strCaption = ""
                strVal = ""
                strValue = ""
                strValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                strTable = "CUS_tCusMst"
                strField = "IntroducerID"
                ' The introducer is checked as an existing customer id whenever one is given. The
                ' NC, MC and GC branch below checks it again together with its branch.
                If strValue <> "" Then
                    arrError = objdalcom.FuncIsValidCusID(struniqueid, strValue)
                    If arrError(0) = "0" Then
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                        strVal = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                        Dim strmsginfo = clsXMLMessage.FnAssgnMsgParam(strCaption, strVal)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsginfo, "")
                        arrError(1) = strerrmsg
                        arrKey(0) = "0"
                    End If
                End If
                ' Tags NC, MC and GC add checks for ID proofs, age and introducer branch on top of
                ' the ones above.
                If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                    Dim dsIDProof As New DataSet
                    Dim dsIDProofErr As New DataSet
                    Dim strDescri As String
                    Dim strErrorVal As String
                    strTable = "CUS_tMemTypes"
                    strField = "IdShrtDescr"
                    strDescri = dsxml.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                    ' The grid XML goes through a DataSet and back. The Replace chain then undoes
                    ' entity escaping before the text is sent to FuncIsValidIDProof. For example,
                    ' "&lt;Row&gt;" becomes "<Row>" and "&amp;quot;" becomes a double quote. An
                    ' escaped "&gt;" is collapsed only when an escaped CR and LF follow it.
                    dsIDProof = ObjTTdll.FnXMLToDS(strDescri, "")
                    strDescri = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIDProof), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                    If strDescri <> "" Then
                        arrError = objDAL.FuncIsValidIDProof(struniqueid, strDescri)
                        ' Here the data-access call signals errors with "1". Its second slot holds
                        ' XML with one row per failure, each with ERRORNO, CTRL and VALUE.
                        If arrError(0) = "1" Then
                            dsIDProofErr = ObjTTdll.FnXMLToDS(arrError(1), "")
                            ' Each failed row becomes its own message: the text for ERRORNO with
                            ' the CTRL caption, followed by the offending VALUE.
                            For intA As Integer = 0 To dsIDProofErr.Tables(0).Rows.Count - 1
                                strErrorVal = objxml.FnGetMsg(dsIDProofErr.Tables(0).Rows(intA).Item("ERRORNO"), strlang, dsIDProofErr.Tables(0).Rows(intA).Item("CTRL"), strTable, _ScrXmlCaption)
                                strErrorVal = strErrorVal + " " + dsIDProofErr.Tables(0).Rows(intA).Item("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIDProofErr.Tables(0).Rows(intA).Item("ERRORNO"), "VALIDATION", strErrorVal, "")
                            Next
                            ' The status is switched to "0" so that the common test below marks
                            ' the key as failed.
                            arrError(0) = "0"
                            arrError(1) = strerrmsg
                        End If
                        If arrError(0) = "0" Then
                            arrKey(0) = "0"
                        End If
                    End If
                    strTable = ""
                    strField = ""
                    strCaption = ""
                    strVal = ""
                    strValue = ""
                    Dim DOB As Date = dsxml.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                    Dim BusnsDate As Date = dsxml.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")
                    Dim AgeFlag As Integer
                    ' For constitution code 17, V261 is raised when the customer has already
                    ' reached 216 months, which is 18 years. When DateDiff counts exactly 216
                    ' month boundaries, the day of the month decides. Take a birth date on day 10:
                    ' a business date 216 months later on day 10 or later gives AgeFlag 0, and so
                    ' does one on day 9, since Day equals DOB.Day - 1. Day 8 gives AgeFlag 1, and
                    ' no message is added.
                    If dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then
                        If DateDiff(DateInterval.Month, DOB, BusnsDate) >= 216 Then
                            If DateDiff(DateInterval.Month, DOB, BusnsDate) = 216 Then
                                If BusnsDate.Day >= DOB.Day Then
                                    AgeFlag = 0
                                ElseIf BusnsDate.Day = (DOB.Day - 1) Then
                                    AgeFlag = 0
                                Else
                                    AgeFlag = 1
                                End If
                            Else
                                AgeFlag = 0
                            End If
                        Else
                            AgeFlag = 1
                        End If
                        If AgeFlag = 0 Then
                            strTable = "CUS_tCusMst"
                            strField = "DOB"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                            arrError(1) = strerrmsg
                            arrKey(0) = "0"
                        End If
                    Else
                        Dim arrConst(2) As String
                        Dim strConstCode As String
                        strConstCode = dsxml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                        ' The constitution type is read from arrConst(1). Only the type
                        ' "Individual" gets the age range check.
                        arrConst = objDAL.FuncConstTypeValidation(struniqueid, strConstCode)
                        If arrConst(1) = "Individual" Then
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If DOB.AddYears(125) <= BusnsDate Or DOB.AddYears(18) > BusnsDate Then
                                strTable = "CUS_tCusMst"
                                strField = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                arrError(1) = strerrmsg
                                arrKey(0) = "0"
                            End If
                        End If

                    End If
                    strTable = ""
                    strField = ""
                    strCaption = ""
                    strVal = ""
                    strValue = ""
                    strValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    ' Here the introducer is validated together with its branch, IntroBrID, and a
                    ' failure adds V048 rather than V002.
                    Dim strIntroBranch As String = dsxml.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                    strTable = "CUS_tCusMst"
                    strField = "IntroducerID"
                    If strValue <> "" Then
                        arrError = objDAL.FuncIsValidIntroId(struniqueid, strValue, strIntroBranch)
                        If arrError(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                            strVal = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                            Dim strmsginfo = clsXMLMessage.FnAssgnMsgParam(strCaption, strVal)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strmsginfo, "")
                            arrError(1) = strerrmsg
                            arrKey(0) = "0"
                        End If
                    End If
                End If
                strTable = ""
                strField = ""
                strCaption = ""
                strVal = ""
                strValue = ""
                ' Only staff flags TS and RS need an employee id. A blank EmpId skips the lookup.
                If dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or dsxml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                    strValue = dsxml.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                    If strValue <> "" Then

                        strTable = "CUS_tCusMst"
                        strField = "EmpId"
                        arrError = objDAL.FuncIsValidEmpId(struniqueid, strValue)
                        If arrError(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                            Dim strmsginfo As String
                            strVal = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            strmsginfo = clsXMLMessage.FnAssgnMsgParam(strCaption, strVal)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsginfo, "")
                            arrError(1) = strerrmsg
                            arrKey(0) = "0"
                        End If
                        strTable = ""
                        strField = ""
                        strCaption = ""
                        strVal = ""
                    End If
                End If
            End If
            ' Collapses the status. Any check that set "0" keeps it, and an untouched slot, which
            ' is Nothing, becomes "-1".
            If arrKey(0) = "0" Then
                arrKey(0) = "0"
            Else
                arrKey(0) = "-1"
            End If
            ' The XML is rebuilt on success too, so callers always get the context and tables back
            ' with any messages.
            arrKey(1) = objxml.FuncSetXMLString(arrxml, dsxml, strerrmsg)
            Return arrKey
        Catch ex As Exception
            ' Any failure, including a missing table or column or a value that won't convert, is
            ' thrown again to the caller unchanged.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks up the customer by branch and customer id. When Fn_schkExists returns "0", V017 is
    ''' added as a PROCESS message and the status becomes "0"; any other result gives "-1".
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsxml As New DataSet
            Dim arrKey(2) As String
            Dim arrError(2) As String
            Dim arrxml() As Collection = Nothing
            objxml.FuncGetXMLString(strxml, arrxml, dsxml, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(arrxml, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(arrxml, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(arrxml, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(arrxml, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(arrxml, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(arrxml, "evOprtnTag")
            Dim brid As String
            Dim cusid As String
            'Branch Id
            brid = dsxml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            ' The DataSet table lookup matches "Cus_tCusMst" to CUS_tCusMst because the lookup
            ' ignores case when only one table fits.
            cusid = dsxml.Tables("Cus_tCusMst").Rows(0).Item("CusId")
            arrError = objDAL.Fn_schkExists(strUniqueid, brid, cusid)
            If arrError(0) = "0" Then
                arrError(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                arrError(1) = strerrmsg
                arrError(1) = objxml.FuncSetXMLString(arrxml, dsxml, strerrmsg)
            End If
            If arrError(0) = "0" Then
                arrKey(0) = "0"
            Else
                arrKey(0) = "-1"
            End If
            ' arrKey(1) is built again here, so the XML placed in arrError(1) above is not what
            ' gets returned.
            arrKey(1) = objxml.FuncSetXMLString(arrxml, dsxml, strerrmsg)
            Return arrKey
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other two functions, this one returns arrError, not arrKey. Status "0" means a
    ''' record with the same checksum was found for another case and override was not allowed, and
    ''' V091 is attached. Otherwise the status is "-1", or with AllowOverride the data-access array
    ''' is returned unchanged.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim dsxml As New DataSet
            Dim dsret As New DataSet
            Dim arrKey(2) As String
            Dim arrError(2) As String
            Dim arrxml() As Collection = Nothing
            objxml.FuncGetXMLString(strxml, arrxml, dsxml, strerrmsg, _ScrXmlSchema)
            Dim strCheckSum As String
            ' The checksum comes from the submitted row, while cusid comes in as a separate
            ' argument. Both are passed to FuncCUS_sSelCheckSum.
            strCheckSum = dsxml.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")
            arrError = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strCheckSum, cusid)
            ' An empty second slot means the lookup returned no XML, which counts as no conflict.
            If (arrError(1) <> "") Then
                dsret = ObjTTdll.FnXMLToDS(arrError(1), "")
                If Not AllowOverride Then
                    If dsret.Tables.Count > 0 Then
                        If dsret.Tables(0).Rows.Count > 0 Then
                            arrError(0) = "0"
                            ' The V091 text is read in the fixed culture en-US, not in the user's
                            ' language as elsewhere.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            arrError(1) = strerrmsg
                            arrError(1) = objxml.FuncSetXMLString(arrxml, dsxml, strerrmsg)
                        Else
                            arrError(0) = "-1"
                        End If
                    Else
                        arrError(0) = "-1"
                    End If
                Else
                    ' With override allowed, the data-access result goes back as it is, including
                    ' whatever status and XML it held.
                    If AllowOverride Then
                        Return arrError
                    Else
                        arrError(0) = "-1"
                    End If

                End If
            Else
                arrError(0) = "-1"
            End If
            Return arrError
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The auto-implemented property's hidden backing field is _ScrXmlCaption, which every
    ''' FnReadCaption and FnGetMsg call above reads. It must be set before validation for captions
    ''' to resolve.
    ''' </summary>
    Public Property ScrXmlCaption() As String
End Class
End Namespace
