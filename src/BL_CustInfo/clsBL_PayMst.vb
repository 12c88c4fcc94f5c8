' Business-layer checks for a customer master entry screen, driven by an XML request. Each public
' method parses the request into a Collection array and a DataSet through
' clsXMLMessage.FuncGetXMLString, using the schema held in ScrXmlSchema. It then reads row 0 of
' named tables, asks DAL objects to look up keys, and appends coded messages to the class-level
' strerrmsg field. FnKeyvaldtn and FnChkExists return a String array whose element 0 is "0" when a
' check failed and "-1" otherwise, with element 1 holding the response XML, while FnChkSum returns
' the array its DAL call produced, possibly altered. ScrXmlSchema, and ScrXmlCaption for
' FnKeyvaldtn, must be set before these methods are called.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTTransaction
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.DAL_THEMEPROCBS
Namespace BL_CustInfo
    '-------------------------------------------------------------------------------------
    ' Begin Block 
    '------------------------------------------------------------------------------------- 
    Public Class clsBL_PayMst

#Region " Data members "

#Region "Data members Declaration for Error handling"
        Dim objErr As New ErrorHandler
        ''' <summary>
        ''' Data access object for the lookups specific to this class: customer ID, product, ID
        ''' proof, introducer, employee, constitution type, existence and checksum checks.
        ''' </summary>
        Dim objDAL As New DAL_CustInfo.clsDAL_PayMst
        ''' <summary>
        ''' Shared customer data access used for constitution, constituent and customer ID lookups
        ''' that FnKeyvaldtn delegates instead of using objDAL.
        ''' </summary>
        Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
        Dim P_CnStr As String
        ''' <summary>
        ''' Schema text passed to every FuncGetXMLString call; parsing in all three methods depends
        ''' on it being set through ScrXmlSchema first.
        ''' </summary>
        Dim _ScrXmlSchema As String
#End Region


        Dim P_strType As String
        Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
        Dim objxml As New clsXMLMessage
        ''' <summary>
        ''' Accumulated message text shared by all three methods. Each check appends to whatever
        ''' value it holds after FuncGetXMLString, and the final value goes into the response built
        ''' by FuncSetXMLString.
        ''' </summary>
        Dim strerrmsg As String

        Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
        Dim strScreen As String

        Dim strcrtdby, strcrtddt, strCrtdDtTime As String
        Dim intResult As Integer
        Dim struniqueid As String
        ''' <summary>
        ''' Operation tag read from the request collection; in FnKeyvaldtn it selects which group of
        ''' checks runs.
        ''' </summary>
        Dim mode As String
        Dim ObjTTdll As New TTDeveloper.StrManip
        ''' <summary>
        ''' Browser language from the request, used to pick resource message text; FnChkSum does not
        ''' set it.
        ''' </summary>
        Dim strlang As String
        Dim dsxml As DataSet
        Dim strscreenxml As String
        Dim intA As Integer
        Dim _ScrXmlCaption As String

        ''' <summary>
        ''' Set this before any method call, because each method hands the value to FuncGetXMLString
        ''' when it parses the request.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

#End Region
#Region "Business Function/Subroutine "

        ' The following function is used to check validations and return the status of validations to front-end 
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            ' Any exception, including a missing table, row or column in the parsed DataSet, is
            ' rethrown unchanged by the Catch at the end.
            Try
                Dim objcol() As Collection
                Dim dsInXml As New DataSet
                Dim ctrl As String
                Dim tbl As String
                Dim caption As String
                Dim msgText As String
                Dim ErrorCode(), arrOutput() As String
                Dim BrId As String
                Dim msg As String
                ' Index 0 carries the pass or fail flag and index 1 the response XML; index 2 is
                ' never set.
                arrOutput = New String(2) {}
                ErrorCode = New String(2) {}
                ' Fills objcol with the request's context values and dsInXml with its tables;
                ' every later read depends on both.
                objxml.FuncGetXMLString(strxml, objcol, dsInXml, strerrmsg, _ScrXmlSchema)
                ''Reading values from Collection(0) object 
                strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evMnuId")
                strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evUsrId")
                strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evLogDt")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evDateTime")
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evUsrBrwLang")
                mode = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evOprtnTag") ' REd value from control the operation mode
                ' Modes "N", "M" and "V" run only the branch check and, for "M" and "V", the
                ' customer ID check. Every other mode skips these and runs the field checks
                ' further down.
                If mode = "N" Or mode = "M" Or mode = "V" Then
                    BrId = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("BrID")

                    tbl = "CUS_tCusMst"
                    ctrl = "BrId"
                    Dim objDAL_SAMCommon As New DAL_SAMCommon
                    ' The branch on the customer row is validated against the operating branch
                    ' from the control table and the screen ID read above.
                    Dim OprBrId As String = dsInXml.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                    If Not (objDAL_SAMCommon.FnIsValidBrId(struniqueid, BrId, OprBrId, strScreen)) Then
                        ' Every failure uses the same pattern: read the field caption from
                        ' ScrXmlCaption by table and control, fetch the message text by code and
                        ' language, merge the caption into the text, append it to strerrmsg, and
                        ' set arrOutput(0) to "0" to mark failure.
                        caption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tbl, ctrl)
                        msgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        Dim outstr As String
                        outstr = clsXMLMessage.FnAssgnMsgParam(caption, msgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", outstr, "")
                        ErrorCode(1) = strerrmsg
                        arrOutput(0) = "0"

                    End If
                    tbl = ""
                    ctrl = ""
                    caption = ""
                    msgText = ""
                End If
                If mode = "M" Or mode = "V" Then
                    Dim CusID As Object = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("CusID")

                    tbl = "CUS_tCusMst"
                    ctrl = "CusID"
                    ' ErrorCode is replaced by the DAL's array. A "0" in element 0 means the
                    ' lookup failed, so writing strerrmsg into element 1 changes only this local
                    ' array.
                    ErrorCode = objDAL.FunCusIDChk(struniqueid, CusID)
                    If ErrorCode(0) = "0" Then
                        caption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tbl, ctrl)
                        msgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        Dim outstr As String
                        outstr = clsXMLMessage.FnAssgnMsgParam(caption, msgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", outstr, "")
                        ErrorCode(1) = strerrmsg
                        arrOutput(0) = "0"

                    End If
                End If
                BrId = ""
                ' Runs for every mode except "N", "M" and "V", so each field check below can add
                ' its own message in the same call.
                If mode <> "N" And mode <> "M" And mode <> "V" Then
                    Dim KeyValue As String = ""
                    'To validate whether ConstCode exists or not

                    KeyValue = ""
                    tbl = "TBLCONTROL"
                    ctrl = "Address"
                    ' An empty Address in the control table raises V001; this check does not stop
                    ' the later ones.
                    If dsInXml.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                        caption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tbl, ctrl)
                        msgText = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                        Dim outstr As String
                        outstr = clsXMLMessage.FnAssgnMsgParam(caption, msgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", outstr, "")
                        ErrorCode(1) = strerrmsg
                        arrOutput(0) = "0"

                    End If
                    KeyValue = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                    tbl = "CUS_tCusMst"
                    ctrl = "ConstCode"
                    ' An empty key skips the lookup, so a blank ConstCode never produces a message
                    ' here.
                    If KeyValue <> "" Then
                        ErrorCode = objdalcom.FuncIsValidConstitution(struniqueid, KeyValue)
                        If ErrorCode(0) = "0" Then

                            caption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tbl, ctrl)
                            msgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim outstr As String
                            outstr = clsXMLMessage.FnAssgnMsgParam(caption, msgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", outstr, "")
                            ErrorCode(1) = strerrmsg
                            arrOutput(0) = "0"

                        End If
                    End If
                    ' The CUS_tShrAcctMst row is read only for a "Member" customer type, so
                    ' requests of other types need not carry that table.
                    If dsInXml.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then
                        tbl = ""
                        ctrl = ""
                        caption = ""
                        msgText = ""
                        KeyValue = ""
                        KeyValue = dsInXml.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                        tbl = "CUS_tShrAcctMst"
                        ctrl = "Constituent"
                        If KeyValue <> "" Then
                            ErrorCode = objdalcom.FuncIsValidConstituent(struniqueid, KeyValue)
                            If ErrorCode(0) = "0" Then
                                caption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tbl, ctrl)
                                msgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim outstr As String
                                outstr = clsXMLMessage.FnAssgnMsgParam(caption, msgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", outstr, "")
                                ErrorCode(1) = strerrmsg
                                arrOutput(0) = "0"

                            End If
                        End If
                        tbl = ""
                        ctrl = ""
                        caption = ""
                        msgText = ""
                        KeyValue = ""
                        KeyValue = dsInXml.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                        tbl = "CUS_tShrAcctMst"
                        ctrl = "PrdID"
                        If KeyValue <> "" Then
                            ' The product is looked up through objDAL, unlike the constituent
                            ' check above, which uses objdalcom.
                            ErrorCode = objDAL.FuncIsValidProduct(struniqueid, KeyValue)
                            If ErrorCode(0) = "0" Then
                                caption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tbl, ctrl)
                                msgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim outstr As String
                                outstr = clsXMLMessage.FnAssgnMsgParam(caption, msgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", outstr, "")
                                ErrorCode(1) = strerrmsg
                                arrOutput(0) = "0"

                            End If
                        End If

                    End If


                    'to check whether the Intoducer ID is there

                    tbl = ""
                    ctrl = ""
                    caption = ""
                    msgText = ""
                    KeyValue = ""
                    KeyValue = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    tbl = "CUS_tCusMst"
                    ctrl = "IntroducerID"
                    If KeyValue <> "" Then
                        ' Only checks that the introducer exists as a customer. The "NC", "MC" and
                        ' "GC" modes repeat the check below against the introducer's branch, so
                        ' one bad introducer can add two messages.
                        ErrorCode = objdalcom.FuncIsValidCusID(struniqueid, KeyValue)
                        If ErrorCode(0) = "0" Then

                            caption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tbl, ctrl)
                            msgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim outstr As String
                            outstr = clsXMLMessage.FnAssgnMsgParam(caption, msgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", outstr, "")
                            ErrorCode(1) = strerrmsg
                            arrOutput(0) = "0"

                        End If
                    End If
                    ' These three modes add the ID proof grid check, the age check and the
                    ' introducer-branch check.
                    If mode = "NC" Or mode = "MC" Or mode = "GC" Then

                        Dim ds As New DataSet
                        Dim dsIdProofErr As New DataSet
                        tbl = "CUS_tMemTypes"
                        ctrl = "IdShrtDescr"
                        ' The grid arrives as XML text in a single column. It is loaded into a
                        ' DataSet and written back out, so the text sent to the DAL is in
                        ' FnDSToXML's form after unescaping.
                        Dim strgrd As String = dsInXml.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                        ds = ObjTTdll.FnXMLToDS(strgrd, "")
                        ' Nested Replace calls apply innermost first. For example, "&lt;Row&gt;"
                        ' becomes "<Row>", "&amp;quot;" becomes a double quote, and an escaped ">"
                        ' followed by an escaped CR LF collapses to a single ">".
                        strgrd = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(ds), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                        ' An empty grid string skips the ID proof lookup entirely.
                        If strgrd <> "" Then
                            ErrorCode = objDAL.FuncIsValidIDProof(struniqueid, strgrd)
                            ' Here the DAL signals errors with "1", and element 1 then holds XML
                            ' whose rows carry ERRORNO, CTRL and VALUE.
                            If ErrorCode(0) = "1" Then
                                dsIdProofErr = ObjTTdll.FnXMLToDS(ErrorCode(1), "")
                                For i As Integer = 0 To dsIdProofErr.Tables(0).Rows.Count - 1
                                    ' Each error row becomes its own message: text from the error
                                    ' number and control caption, followed by a space and the
                                    ' offending value.
                                    msg = objxml.FnGetMsg(dsIdProofErr.Tables(0).Rows(i).Item("ERRORNO"), strlang, dsIdProofErr.Tables(0).Rows(i).Item("CTRL"), tbl, _ScrXmlCaption)
                                    msg = msg + " " + dsIdProofErr.Tables(0).Rows(i).Item("VALUE")
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIdProofErr.Tables(0).Rows(i).Item("ERRORNO"), "VALIDATION", msg, "")
                                Next
                                ' Setting "0" turns the DAL's "1" into this method's failure flag,
                                ' so the next test marks the output as failed.
                                ErrorCode(0) = "0"
                                ErrorCode(1) = strerrmsg
                            End If
                            ' A "0" returned directly by the DAL also marks failure, though in
                            ' that case no message is appended.
                            If ErrorCode(0) = "0" Then
                                arrOutput(0) = "0"
                            End If
                        End If

                        tbl = ""
                        ctrl = ""
                        caption = ""
                        msgText = ""
                        ' Under18 = 0 means the customer has reached 18 years on the business date, and
                        ' 1 means not yet.
                        Dim CustDOB, BusDate As Date
                        Dim Under18 As Integer
                        ' Both dates come from the request. A value that cannot convert to Date
                        ' raises an exception that the final Catch rethrows.
                        CustDOB = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                        BusDate = dsInXml.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")
                        ' ConstCode "17" uses a month-count test; every other code asks the DAL
                        ' for its constitution type.
                        If dsInXml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then

                            'if constType is individual
                            If DateDiff(DateInterval.Month, CustDOB, BusDate) >= 216 Then
                                ' DateDiff by month counts calendar month boundaries and ignores
                                ' the day. Exactly 216 months (18 × 12) lets the day of month
                                ' decide, more than 216 always gives 0, and fewer always gives 1.
                                If DateDiff(DateInterval.Month, CustDOB, BusDate) = 216 Then
                                    ' Example: for someone born on the 15th with a business date
                                    ' 216 months later, the 15th or later gives 0. The 14th also
                                    ' gives 0, since 14 = 15 − 1, while the 13th gives 1.
                                    If BusDate.Day >= CustDOB.Day Then
                                        Under18 = 0
                                    ElseIf BusDate.Day = CustDOB.Day - 1 Then
                                        Under18 = 0
                                    Else
                                        Under18 = 1
                                    End If
                                Else
                                    Under18 = 0
                                End If
                            Else
                                Under18 = 1
                            End If
                            ' In this branch the message is raised when Under18 is 0, meaning the
                            ' customer has reached 18. That is the opposite of the
                            ' constitution-type branch below, which fails customers under 18.
                            If Under18 = 0 Then
                                tbl = "CUS_tCusMst"
                                ctrl = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                ErrorCode(1) = strerrmsg
                                arrOutput(0) = "0"
                            End If
                        Else
                            Dim retconst(2) As String
                            Dim ConstCode As String
                            ConstCode = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                            ' Element 1 of the returned array holds the constitution type name;
                            ' only "Individual" triggers the age limits.
                            retconst = objDAL.FuncConstTypeValidation(struniqueid, ConstCode)
                            ' Example: for a birthday on the 10th, a business date on the 9th just
                            ' before the 18th anniversary leaves AddYears(18) later than BusDate,
                            ' so V261 is appended.
                            If retconst(1) = "Individual" Then
                                ' Age in completed years at the business date: under 18, or 125 and over, fails.
                                If CustDOB.AddYears(125) <= BusDate Or CustDOB.AddYears(18) > BusDate Then
                                    tbl = "CUS_tCusMst"
                                    ctrl = "DOB"
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                    ErrorCode(1) = strerrmsg
                                    arrOutput(0) = "0"
                                End If
                            End If
                        End If

                        tbl = ""
                        ctrl = ""
                        caption = ""
                        msgText = ""
                        KeyValue = ""
                        KeyValue = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                        ' The introducer's branch travels with the ID, so this lookup can fail
                        ' where the plain customer ID check above passed; it appends V048.
                        Dim IntroBrId As String = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                        tbl = "CUS_tCusMst"
                        ctrl = "IntroducerID"
                        If KeyValue <> "" Then
                            ErrorCode = objDAL.FuncIsValidIntroId(struniqueid, KeyValue, IntroBrId)
                            If ErrorCode(0) = "0" Then
                                caption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tbl, ctrl)
                                msgText = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                                Dim outstr As String
                                outstr = clsXMLMessage.FnAssgnMsgParam(caption, msgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", outstr, "")
                                ErrorCode(1) = strerrmsg
                                arrOutput(0) = "0"

                            End If
                        End If

                    End If

                    tbl = ""
                    ctrl = ""
                    caption = ""
                    msgText = ""
                    KeyValue = ""
                    ' The employee ID is checked only when WhetherStaff is "TS" or "RS", and only
                    ' when it is not empty.
                    If dsInXml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or dsInXml.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                        KeyValue = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                        If KeyValue <> "" Then
                            tbl = "CUS_tCusMst"
                            ctrl = "EmpId"
                            ErrorCode = objDAL.FuncIsValidEmpId(struniqueid, KeyValue)
                            If ErrorCode(0) = "0" Then
                                caption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tbl, ctrl)
                                msgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim outstr As String
                                outstr = clsXMLMessage.FnAssgnMsgParam(caption, msgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", outstr, "")
                                ErrorCode(1) = strerrmsg
                                arrOutput(0) = "0"

                            End If
                            tbl = ""
                            ctrl = ""
                            caption = ""
                            msgText = ""
                        End If
                    End If
                End If
                ' Element 0 ends as "0" if any check failed and "-1" if none did; the first branch
                ' leaves the value unchanged.
                If arrOutput(0) = "0" Then
                    arrOutput(0) = "0"
                Else
                    arrOutput(0) = "-1"
                End If
                ' The response XML is rebuilt from the parsed collection and tables, together with
                ' every message gathered above.
                arrOutput(1) = objxml.FuncSetXMLString(objcol, dsInXml, strerrmsg)
                Return arrOutput
            Catch
                Throw
            End Try
        End Function


        ''' <summary>
        ''' Asks the DAL whether the customer ID on the given branch matches the DAL's existence
        ''' test. When it reports "0", the method appends the V017 PROCESS message and returns "0"
        ''' in element 0; otherwise it returns "-1". Either way, element 1 is the response XML.
        ''' </summary>
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
            Try
                Dim objcol() As Collection
                Dim dsInXml As New DataSet
                Dim ErrorCode(), arrOutput() As String
                Dim BrId, Cusid As String

                arrOutput = New String(2) {}
                ErrorCode = New String(2) {}

                objxml.FuncGetXMLString(strxml, objcol, dsInXml, strerrmsg, _ScrXmlSchema)
                'Reading values from Collection(0) object 
                strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evMnuId")
                strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evUsrId")
                strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evLogDt")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evDateTime")
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evUsrBrwLang")
                mode = objTHEMEPROCBSGEN.FnRtnEntColValue(objcol, "evOprtnTag") ' REd value from control the operation mode
                ' The DataSet table lookup by name falls back to a case-insensitive match, so
                ' "Cus_tCusMst" on the next line finds the same table as "CUS_tCusMst".
                BrId = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                Cusid = dsInXml.Tables("Cus_tCusMst").Rows(0).Item("CusId")

                ' Only element 0 of the DAL's array decides the result; the element 1 values
                ' written below are not returned.
                ErrorCode = objDAL.Fn_schkExists(strUniqueid, BrId, Cusid)
                If ErrorCode(0) = "0" Then
                    ErrorCode(0) = "0"
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                    ErrorCode(1) = strerrmsg
                    ErrorCode(1) = objxml.FuncSetXMLString(objcol, dsInXml, strerrmsg)

                End If
                If ErrorCode(0) = "0" Then
                    arrOutput(0) = "0"
                Else
                    arrOutput(0) = "-1"
                End If
                ' The response is built whether or not V017 was appended, so callers always
                ' receive the parsed request back.
                arrOutput(1) = objxml.FuncSetXMLString(objcol, dsInXml, strerrmsg)
                Return arrOutput
            Catch
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Compares the request's CheckSum with stored data for cusid. Unlike the other methods, it
        ''' returns the DAL's own array rather than a new one, and it does not read the context
        ''' values from the collection.
        ''' </summary>
        Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
            Try
                Dim objcol() As Collection
                Dim dsInXml As New DataSet
                Dim arrOutput(), ErrorCode(), checksum As String
                Dim ds As New DataSet
                arrOutput = New String(2) {}
                ErrorCode = New String(2) {}
                objxml.FuncGetXMLString(strxml, objcol, dsInXml, strerrmsg, _ScrXmlSchema)
                ' The checksum comes from row 0 of the parsed customer table; the customer ID
                ' comes from the cusid argument, not from the XML.
                checksum = dsInXml.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")
                ErrorCode = objDAL.FuncCUS_sSelCheckSum(strUniqueid, checksum, cusid)
                ' An empty element 1 from the DAL means nothing was found, and the result is "-1"
                ' whatever AllowOverride is.
                If ErrorCode(1) <> "" Then
                    ds = ObjTTdll.FnXMLToDS(ErrorCode(1), "")
                    ' Without override, any returned row counts as a conflict and yields "0" with
                    ' a V091 BREXCEPTIONS message. An empty table, or no tables at all, yields
                    ' "-1".
                    If Not (AllowOverride) Then
                        If ds.Tables.Count > 0 Then
                            If ds.Tables(0).Rows.Count > 0 Then
                                ErrorCode(0) = "0"
                                ' The message text is always read in "en-US", not in the request
                                ' language.
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                                ErrorCode(1) = strerrmsg
                                ' Element 1 is overwritten with the full response XML, so the
                                ' caller receives the message inside the parsed request.
                                ErrorCode(1) = objxml.FuncSetXMLString(objcol, dsInXml, strerrmsg)
                            Else
                                ErrorCode(0) = "-1"
                            End If
                        Else
                            ErrorCode(0) = "-1"
                        End If
                    ElseIf AllowOverride Then
                        Return ErrorCode
                    Else
                        ErrorCode(0) = "-1"
                    End If
                Else
                    ErrorCode(0) = "-1"
                End If
                Return ErrorCode
            Catch
                Throw
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Supplies the caption text that FnKeyvaldtn passes to FnReadCaption and FnGetMsg when
        ''' building message text for failed fields.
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
    '-------------------------------------------------------------------------------------
    ' End of Block 
    '-------------------------------------------------------------------------------------
End Namespace
