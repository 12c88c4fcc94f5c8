' Validates supplementary customer records sent from a screen as XML before they are saved. Each
' public method parses the request with the screen schema into a DataSet plus entity collections
' and reads header values such as the operation tag and browser language. It then calls
' data-access lookups and appends each failure to one message string, which is written back into
' the response XML. Callers set ScrXmlSchema and ScrXmlCaption first, because parsing and message
' captions depend on them. The methods return a string array whose first element is "0" when a
' check failed and "-1" when it passed, except FnChkSum with override, and they rethrow any
' exception.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBS.BL_THEMEPROCBS
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.DAL_CustInfo
Imports DAL_CustInfo
Namespace BL_CustInfo

    ''' <summary>
    ''' Header values and the message buffer are instance fields that each call overwrites, so
    ''' concurrent calls on one instance would share and overwrite them.
    ''' </summary>
    Public Class clsBL_SuplBillupdation
        Dim objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
        ''' <summary>
        ''' Customer-master data access used for the customer id, product, ID proof, constitution
        ''' type, introducer, employee, existence and checksum queries.
        ''' </summary>
        Dim objDAL As New clsDAL_CustomerMaster
        ''' <summary>
        ''' Common lookups used for constitution code, constituent and introducer-as-customer
        ''' checks.
        ''' </summary>
        Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
        Dim P_CnStr As String
        Private _ScrXmlSchema As String
        Dim P_strType As String
        Dim ObjTHEMEPROCBS As New clsTHEMEPROCBS
        Dim objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        ''' <summary>
        ''' Message buffer handed to FuncGetXMLString at the start of each method. Each failed check
        ''' appends an entry to it, and FuncSetXMLString embeds it in the response.
        ''' </summary>
        Dim strerrmsg As String
        Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
        Dim strScreen As String
        Dim strcrtdby As String
        Dim strcrtddt As String
        Dim intResult As Integer
        Dim struniqueid As String
        ''' <summary>
        ''' Operation tag read from the request header. It decides which checks FnKeyvaldtn runs: N,
        ''' M and V get only the branch and customer-id checks, any other tag gets the field checks,
        ''' and NC, MC and GC add the ID proof, age and introducer-branch checks.
        ''' </summary>
        Dim mode As String
        Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Dim strlang As String
        Dim dsxml As DataSet
        Dim strscreenxml As String
        Dim intA As Integer
        Private _ScrXmlCaption As String
        Dim strCrtdDtTime As String

        ''' <summary>
        ''' Schema passed to FuncGetXMLString on every parse, so it must be set before any method is
        ''' called.
        ''' </summary>
        Property ScrXmlSchema() As String
            Get
                ScrXmlSchema = _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        ''' <summary>
        ''' Runs a fixed chain of checks without stopping at the first failure, so one response can
        ''' carry several messages. Arr(0) stays Nothing until some check sets it to "0", and the
        ''' end maps that to "0" (failed) or "-1" (passed). ArrValidate is reused for each
        ''' data-access result and is never returned.
        ''' </summary>
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            Try
                Dim Entity() As Collection = Nothing
                Dim ds As New DataSet
                Dim Arr(2) As String
                Dim ArrValidate(2) As String
                ' Fills Entity and ds. Every later lookup takes Rows(0) of a named table, so a
                ' missing table or row throws and is rethrown to the caller.
                objxml.FuncGetXMLString(strxml, Entity, ds, strerrmsg, _ScrXmlSchema)
                strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evMnuId")
                strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evUsrId")
                strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evLogDt")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evDateTime")
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evUsrBrwLang")
                mode = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evOprtnTag")

                'VALIDATING BRANCH
                Dim BrchID, TbName, ColName, MsgParam, MsgText As String
                ' Branch check for new, modify and view. The branch is validated against the
                ' operating branch from TBLCONTROL and the current screen id.
                If mode = "N" Or mode = "M" Or mode = "V" Then
                    BrchID = ds.Tables("CUS_tCusMst").Rows(0)("BrID")
                    TbName = "CUS_tCusMst"
                    ColName = "BrId"
                    Dim objSAMCommon As New DAL_SAMCommon
                    Dim blnValid As Boolean
                    Dim OprBrId As String = ds.Tables("TBLCONTROL").Rows(0)("OprBrId")
                    blnValid = objSAMCommon.FnIsValidBrId(struniqueid, BrchID, OprBrId, strScreen)
                    If blnValid = False Then
                        MsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TbName, ColName)
                        MsgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        Dim ErrMsg As String = clsXMLMessage.FnAssgnMsgParam(MsgParam, MsgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", ErrMsg)
                        ArrValidate(1) = strerrmsg
                        Arr(0) = "0"
                    End If
                    TbName = ""
                    ColName = ""
                    MsgParam = ""
                    MsgText = ""
                End If

                ' Modify and view also require the customer id to pass FunCusIDChk. This check
                ' uses message V025 like the branch check, so a request can get two V025 entries
                ' with different captions.
                If (mode = "M" Or mode = "V") Then
                    Dim CusID
                    CusID = ds.Tables("CUS_tCusMst").Rows(0)("CusID")
                    TbName = "CUS_tCusMst"
                    ColName = "CusID"
                    ArrValidate = objDAL.FunCusIDChk(struniqueid, CusID)
                    If ArrValidate(0) = "0" Then
                        MsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TbName, ColName)
                        MsgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        Dim ErrMsg As String = clsXMLMessage.FnAssgnMsgParam(MsgParam, MsgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", ErrMsg)
                        ArrValidate(1) = strerrmsg
                        Arr(0) = "0"
                    End If
                End If
                BrchID = ""

                ''Validating common fields Start
                Dim KeyValue As String
                ' Field checks run only for tags other than N, M and V. These tags never reach the
                ' earlier two blocks, so the two groups of checks never mix in one call.
                If ((mode <> "N") And (mode <> "M") And (mode <> "V")) Then
                    KeyValue = ""
                    Dim TbName1, ColName1, MsgParam1, MsgText1 As String
                    TbName1 = "TBLCONTROL"
                    ColName1 = "Address"
                    ' An empty address is a mandatory-field failure (V001), with the caption taken
                    ' from the TBLCONTROL column.
                    If ds.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                        MsgParam1 = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TbName1, ColName1)
                        MsgText1 = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(MsgParam1, MsgText1))
                        ArrValidate(1) = strerrmsg
                        Arr(0) = "0"
                    End If

                    KeyValue = ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                    TbName1 = "CUS_tCusMst"
                    ColName1 = "ConstCode"

                    ' An empty constitution code skips the lookup, so the field is only checked
                    ' when filled.
                    If KeyValue <> "" Then
                        ArrValidate = objdalcom.FuncIsValidConstitution(struniqueid, KeyValue)
                        If ArrValidate(0) = "0" Then
                            MsgParam1 = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TbName1, ColName1)
                            MsgText1 = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim ErrMsg1 As String = clsXMLMessage.FnAssgnMsgParam(MsgParam1, MsgText1)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", ErrMsg1)
                            ArrValidate(1) = strerrmsg
                            Arr(0) = "0"
                        End If

                    End If

                    ' Member customers also have their share-account constituent and product
                    ' checked. CUS_tShrAcctMst is read only in this branch, so other customer
                    ' types need no such table.
                    If ds.Tables("CUS_tCusMst").Rows(0)("CustomerType") = "Member" Then
                        TbName1 = ""
                        ColName1 = ""
                        MsgParam1 = ""
                        MsgText1 = ""
                        KeyValue = ""

                        KeyValue = ds.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                        TbName1 = "CUS_tShrAcctMst"
                        ColName1 = "Constituent"

                        If KeyValue <> "" Then
                            ArrValidate = objdalcom.FuncIsValidConstituent(struniqueid, KeyValue)
                            If ArrValidate(0) = "0" Then
                                MsgParam1 = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TbName1, ColName1)
                                MsgText1 = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim ErrMsg2 As String = clsXMLMessage.FnAssgnMsgParam(MsgParam1, MsgText1)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", ErrMsg2)
                                ArrValidate(1) = strerrmsg
                                Arr(0) = "0"
                            End If
                        End If
                        TbName1 = ""
                        ColName1 = ""
                        MsgParam1 = ""
                        MsgText1 = ""
                        KeyValue = ""
                        KeyValue = ds.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                        TbName1 = "CUS_tShrAcctMst"
                        ColName1 = "PrdID"

                        If KeyValue <> "" Then
                            ArrValidate = objDAL.FuncIsValidProduct(struniqueid, KeyValue)
                            If ArrValidate(0) = "0" Then
                                MsgParam1 = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TbName1, ColName1)
                                MsgText1 = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim ErrMsg2 As String = clsXMLMessage.FnAssgnMsgParam(MsgParam1, MsgText1)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", ErrMsg2)
                                ArrValidate(1) = strerrmsg
                                Arr(0) = "0"
                            End If

                        End If
                    End If

                    TbName1 = ""
                    ColName1 = ""
                    MsgParam1 = ""
                    MsgText1 = ""
                    KeyValue = ""
                    KeyValue = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    TbName1 = "CUS_tCusMst"
                    ColName1 = "IntroducerID"

                    If KeyValue <> "" Then

                        ' The introducer is checked here only as an existing customer id. For NC,
                        ' MC and GC it is checked again below together with its branch, and a bad
                        ' id can then produce both V002 and V048.
                        ArrValidate = objdalcom.FuncIsValidCusID(struniqueid, KeyValue)
                        If ArrValidate(0) = "0" Then
                            MsgParam1 = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TbName1, ColName1)
                            MsgText1 = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim ErrMsg2 As String = clsXMLMessage.FnAssgnMsgParam(MsgParam1, MsgText1)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", ErrMsg2)
                            ArrValidate(1) = strerrmsg
                            Arr(0) = "0"
                        End If

                    End If

                    Dim DOB As Date
                    Dim BusinessDate As Date
                    Dim intUnder18 As Integer
                    ' Extra checks run only for the NC, MC and GC tags.
                    If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                        Dim dsIdProof As New DataSet
                        Dim dsError As New DataSet
                        TbName1 = "CUS_tMemTypes"
                        ColName1 = "IdShrtDescr"
                        Dim strxmlIdProof As String
                        ' The ID-proof grid arrives as XML in one cell. It is loaded into a
                        ' DataSet and written back to XML before being unescaped.
                        strxmlIdProof = ds.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                        dsIdProof = ObjTTdll.FnXMLToDS(strxmlIdProof)
                        Dim strIdProofValue As String
                        strIdProofValue = ObjTTdll.FnDSToXML(dsIdProof)
                        ' This undoes the entity escaping left by the round trip. It covers single
                        ' and double-escaped angle brackets and quotes, and a "&gt;" followed by
                        ' an escaped CR LF collapses to ">", so the DAL receives plain markup.
                        strIdProofValue = Replace(Replace(Replace(Replace(Replace(strIdProofValue, "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                        ' An empty grid skips the ID-proof lookup entirely.
                        If strIdProofValue <> "" Then
                            ArrValidate = objDAL.FuncIsValidIDProof(struniqueid, strIdProofValue)
                            ' Unlike the other lookups, FuncIsValidIDProof signals failure with
                            ' "1" and returns an XML error list. Each row's ERRORNO, CTRL and
                            ' VALUE become one message, and element 0 is then set to "0" so the
                            ' shared failure test below applies.
                            If ArrValidate(0) = "1" Then
                                dsError = ObjTTdll.FnXMLToDS(ArrValidate(1))
                                Dim j As Integer
                                For j = 0 To dsError.Tables(0).Rows.Count - 1
                                    ' The message text comes from the error number and the
                                    ' control's caption in ScrXmlCaption. The offending value is
                                    ' appended after a space.
                                    Dim ErrMsg1 As String = objxml.FnGetMsg(dsError.Tables(0).Rows(j).Item("ERRORNO"), strlang, dsError.Tables(0).Rows(j).Item("CTRL"), TbName1, _ScrXmlCaption)
                                    ErrMsg1 = ErrMsg1 + " " + dsError.Tables(0).Rows(j).Item("VALUE")
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsError.Tables(0).Rows(j).Item("ERRORNO"), "VALIDATION", ErrMsg1)
                                Next
                                ArrValidate(0) = "0"
                                ArrValidate(1) = strerrmsg
                            End If
                            If ArrValidate(0) = "0" Then
                                Arr(0) = "0"
                            End If
                        End If
                        TbName1 = ""
                        ColName1 = ""
                        MsgParam1 = ""
                        MsgText1 = ""
                        KeyValue = ""
                        ' Date of birth and business date are read from the request. A value that
                        ' does not convert to Date throws.
                        DOB = ds.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                        BusinessDate = ds.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")
                        ' Constitution code "17" uses a month-count rule. The V261 error is raised
                        ' when intUnder18 ends as 0.
                        If ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then
                            ' DateDiff by month counts calendar month boundaries crossed and
                            ' ignores the day. For example, more than 216 months gives 0 and an
                            ' error, and fewer gives 1 and no error. Exactly 216 falls through to
                            ' the day comparison: born on the 20th and checked on the 5th gives 1,
                            ' so no error.
                            If DateDiff(DateInterval.Month, DOB, BusinessDate) >= 216 Then
                                If DateDiff(DateInterval.Month, DOB, BusinessDate) = 216 Then
                                    ' When the business date's day is one less than the birth day,
                                    ' the limit still counts as reached. For example, born on the
                                    ' 10th and checked on the 9th of the 216th month gives intUnder18 =
                                    ' 0 and an error.
                                    If BusinessDate.Day >= DOB.Day Then
                                        intUnder18 = 0
                                    ElseIf BusinessDate.Day = DOB.Day - 1 Then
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
                                TbName1 = "CUS_tCusMst"
                                ColName1 = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                                ArrValidate(1) = strerrmsg
                                Arr(0) = "0"
                            End If
                        Else
                            Dim ArrConst(2) As String
                            Dim ConstCode As String
                            ConstCode = ds.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                            ' Other constitution codes look up their constitution type. Element 1
                            ' of the result holds the type name, and the age rule applies only to
                            ' "Individual".
                            ArrConst = objDAL.FuncConstTypeValidation(struniqueid, ConstCode)
                            ' Age in completed years at the business date: under 18, or 125 and over, fails.
                            If ArrConst(1) = "Individual" Then
                                ' For example, if the 18th birthday falls one day after the
                                ' business date, DOB.AddYears(18) is later than BusinessDate and
                                ' V261 is raised.
                                If DOB.AddYears(125) <= BusinessDate Or DOB.AddYears(18) > BusinessDate Then
                                    TbName1 = "CUS_tCusMst"
                                    ColName1 = "DOB"
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"))
                                    ArrValidate(1) = strerrmsg
                                    Arr(0) = "0"
                                End If
                            End If
                        End If

                        TbName1 = ""
                        ColName1 = ""
                        MsgParam1 = ""
                        MsgText1 = ""
                        KeyValue = ""
                        KeyValue = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                        ' The introducer's branch is read even when no introducer is given, so the
                        ' IntroBrID column must exist.
                        Dim IntroBrID As String = ds.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                        TbName1 = "CUS_tCusMst"
                        ColName1 = "IntroducerID"
                        If KeyValue <> "" Then
                            ' Validates the introducer id together with its branch and reports
                            ' V048 on failure.
                            ArrValidate = objDAL.FuncIsValidIntroId(struniqueid, KeyValue, IntroBrID)
                            If ArrValidate(0) = "0" Then
                                MsgParam1 = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TbName1, ColName1)
                                MsgText1 = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                                Dim ErrMsg2 As String = clsXMLMessage.FnAssgnMsgParam(MsgParam1, MsgText1)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", ErrMsg2)
                                ArrValidate(1) = strerrmsg
                                Arr(0) = "0"
                            End If
                        End If
                    End If

                    TbName1 = ""
                    ColName1 = ""
                    MsgParam1 = ""
                    MsgText1 = ""
                    KeyValue = ""
                    ' Staff flagged TS or RS have their employee id checked when it is filled.
                    ' Other values skip this check.
                    If ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or ds.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS" Then
                        KeyValue = ds.Tables("CUS_tCusMst").Rows(0)("EmpId")
                        If KeyValue <> "" Then
                            TbName1 = "CUS_tCusMst"
                            ColName1 = "EmpId"
                            ArrValidate = objDAL.FuncIsValidEmpId(struniqueid, KeyValue)
                            If ArrValidate(0) = "0" Then
                                MsgParam1 = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TbName1, ColName1)
                                MsgText1 = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim ErrMsg2 As String = clsXMLMessage.FnAssgnMsgParam(MsgParam1, MsgText1)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", ErrMsg2)
                                ArrValidate(1) = strerrmsg
                                Arr(0) = "0"
                            End If
                            TbName1 = ""
                            ColName1 = ""
                            MsgParam1 = ""
                            MsgText1 = ""
                        End If
                    End If

                End If

                ' Any value other than "0", including Nothing when no check failed, becomes "-1",
                ' meaning passed.
                If Arr(0) = "0" Then
                    Arr(0) = "0"
                Else
                    Arr(0) = "-1"
                End If
                ' Rebuilds the response from the parsed entities, the DataSet and the accumulated
                ' messages, so any data changes made during the checks go back too.
                Arr(1) = objxml.FuncSetXMLString(Entity, ds, strerrmsg)
                FnKeyvaldtn = Arr
            Catch ex As Exception
                ' A bare Throw rethrows the exception and keeps its original stack trace.
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Checks the existence of the branch and customer pair through Fn_schkExists. A "0" result
        ''' is a failure reported as V017 under PROCESS, and any other result passes.
        ''' </summary>
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()

            Try


                Dim Entity() As Collection = Nothing
                Dim ds As New DataSet
                Dim ArrErrStr(2) As String
                Dim ArrResult(2) As String
                Dim Branch As String
                Dim Cusid As String
                objxml.FuncGetXMLString(strxml, Entity, ds, strerrmsg, _ScrXmlSchema)
                strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evMnuId")
                strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evUsrId")
                strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evLogDt")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evDateTime")
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evUsrBrwLang")
                mode = objTHEMEPROCBSGEN.FnRtnEntColValue(Entity, "evOprtnTag")
                Branch = ds.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                ' The table name differs in case from "CUS_tCusMst". DataSet table lookup ignores
                ' case when only one table matches that way, so both names reach the same table.
                Cusid = ds.Tables("Cus_tCusMst").Rows(0).Item("CusId")

                ArrErrStr = objDAL.Fn_schkExists(strUniqueid, Branch, Cusid)

                If ArrErrStr(0) = "0" Then
                    ArrErrStr(0) = "0"
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"))
                    ArrErrStr(1) = strerrmsg
                    ArrErrStr(1) = objxml.FuncSetXMLString(Entity, ds, strerrmsg)
                End If

                ' Maps the data-access result to the same "0"/"-1" convention, with the response
                ' XML in element 1.
                If ArrErrStr(0) = "0" Then
                    ArrResult(0) = "0"
                Else
                    ArrResult(0) = "-1"
                End If

                ArrResult(1) = objxml.FuncSetXMLString(Entity, ds, strerrmsg)
                FnChkExists = ArrResult
            Catch ex As Exception
                Throw
            End Try
        End Function
        ''' <summary>
        ''' Compares the request's checksum with stored data for the given customer id. A match can
        ''' be accepted by passing AllowOverride as True.
        ''' </summary>
        Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
            Try
                Dim Entity() As Collection = Nothing
                Dim ds As New DataSet()
                Dim dsChkSum As New DataSet
                Dim ArrValidate(2) As String
                Dim ArrRes(2) As String
                Dim strChkSumValue As String


                ' This method reads no header values, so strlang keeps whatever an earlier call on
                ' this instance left in it.
                objxml.FuncGetXMLString(strxml, Entity, ds, strerrmsg, _ScrXmlSchema)

                ' The checksum comes from row 0 of the request, but the customer id comes from the
                ' cusid parameter, not from the XML.
                strChkSumValue = ds.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")
                ArrValidate = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strChkSumValue, cusid)
                ' An empty data-access result counts as passed, and element 1 stays empty.
                If ArrValidate(1) <> "" Then
                    dsChkSum = ObjTTdll.FnXMLToDS(ArrValidate(1))
                    ' Without override, any row in the first returned table is a failure (V091
                    ' under BREXCEPTIONS). The message is always read in "en-US", whatever the
                    ' user's language.
                    If AllowOverride = False Then
                        If dsChkSum.Tables.Count > 0 Then
                            If dsChkSum.Tables(0).Rows.Count > 0 Then
                                ArrValidate(0) = "0"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"))
                                ArrValidate(1) = strerrmsg
                                ' Element 1 is replaced with the response XML carrying the
                                ' message.
                                ArrValidate(1) = objxml.FuncSetXMLString(Entity, ds, strerrmsg)
                            Else
                                ' No rows means passed. Element 1 still holds the XML returned by
                                ' the data-access call, not a response document.
                                ArrValidate(0) = "-1"
                            End If
                        Else
                            ArrValidate(0) = "-1"
                        End If
                    ElseIf AllowOverride = True Then

                        ' With override, the data-access array is returned unchanged, so element 0
                        ' is whatever FuncCUS_sSelCheckSum set and not the "0"/"-1" convention.
                        Return ArrValidate
                    Else
                        ArrValidate(0) = "-1"
                    End If
                Else
                    ArrValidate(0) = "-1"
                End If

                Return ArrValidate
            Catch ex As Exception
                Throw
            End Try
        End Function


        ''' <summary>
        ''' Caption XML that FnReadCaption and FnGetMsg use to name the field in each message. It
        ''' should be set before validation runs.
        ''' </summary>
        Property ScrXmlCaption() As String
            Get
                ScrXmlCaption = _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property
    End Class
End Namespace
