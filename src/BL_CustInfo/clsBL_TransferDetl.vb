' Validates the customer transfer details screen before it is saved. Each public function parses
' the screen XML with objxml.FuncGetXMLString into a DataSet of screen tables and a collection of
' environment values. It then runs checks through the data-access objects, adds localized messages
' to the class field strerrmsg, and returns a string array. In that array, element 0 is "0" when a
' check failed and "-1" otherwise, and element 1 is the screen XML rebuilt with the messages. Set
' ScrXmlSchema, and for FnKeyvaldtn also ScrXmlCaption, before calling, because parsing and
' caption lookup read them. Mode, language and audit values are kept in fields and overwritten by
' each call.
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper

Namespace BL_CustInfo


    '-----------------------------------------------
    ' clsBL_TransferDetl
    ' Controls the business validations of Customer Transfer Details
    '-----------------------------------------------
    Public Class clsBL_TransferDetl
        ' Declares the Error-Handling Object
        Dim objErr As New ErrorHandler

        ' Data-Access Object, to interact with the Data Layer
        Dim objDAL As New clsDAL_TransferDetl()
        ''' <summary>
        ''' Common customer data-access object, used for the constitution, constituent and
        ''' customer-id existence checks in FnKeyvaldtn.
        ''' </summary>
        Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions

        ' Variables that hold the connection
        Dim P_CnStr As String

        ''' <summary>
        ''' Schema passed to every FuncGetXMLString call to parse the incoming screen XML; it is set
        ''' through the ScrXmlSchema property.
        ''' </summary>
        Dim _ScrXmlSchema As String

        ' Variable that holds the member type
        Dim P_strType As String
        Dim ObjTHEMEPROCBS As New clsTHEMEPROCBS

        '
        ' Instantiate XML-Message Object
        '
        Dim objxml As New clsXMLMessage

        '
        ' Error-Handling Variables
        '
        Dim strerrmsg As String

        ''' <summary>
        ''' Reads named environment values, such as menu, user, dates, language and operation tag,
        ''' out of the collections returned by the XML parse.
        ''' </summary>
        Dim objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
        Dim strScreen As String

        '
        ' Audit Variables
        '
        Dim strcrtdby As String
        Dim strcrtddt As String
        Dim intResult As Integer

        '
        ' Unique ID for a specific login
        '
        Dim struniqueid As String

        '
        ' Create-Modify Mode of the screen
        '
        Dim mode As String

        '
        ' String Manipulation Object
        '
        Dim ObjTTdll As New StrManip


        '
        ' Language of the screen
        '
        Dim strlang As String


        Dim dsxml As DataSet
        Dim strscreenxml As String

        Dim intA As Integer

        ''' <summary>
        ''' Caption XML used to turn a table and column pair into a screen caption for messages; it
        ''' is set through the ScrXmlCaption property.
        ''' </summary>
        Dim _ScrXmlCaption As String
        '
        'Variable for Getting Current DateTime
        '
        Dim strCrtdDtTime As String

        ''' <summary>
        ''' Must be assigned before any public function runs, since every one of them parses its
        ''' input against this schema.
        ''' </summary>
        Public Property ScrXmlSchema() As String

            Get
                Return _ScrXmlSchema

            End Get

            Set(ByVal Value As String)

                _ScrXmlSchema = Value

            End Set
        End Property

        ''**** Key Value Validation Function *********''
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            ' Runs the key validations for one screen submission, choosing checks by operation
            ' mode. Every failed check adds a message to strerrmsg and sets returnarray(0) to "0".
            ' Checks do not stop at the first failure, so one call can report several messages.
            Try
                Dim objData As DataSet
                Dim ColnEntVar() As Collection
                Dim returnarray() As String
                Dim errormessage() As String
                Dim TblNm_Error As String
                Dim ColNm As String
                Dim strCaption As String
                Dim strValue As String
                Dim strMsgText As String

                objData = New DataSet
                ' Indexes 0 to 2 exist, but only 0 and 1 are filled. Element 0 stays Nothing until
                ' a check fails, and the block near the end maps that to "-1".
                ReDim returnarray(2)
                ' This array is replaced outright by each DAL call below, so later writes to
                ' element 1 go into the array the DAL returned.
                ReDim errormessage(2)

                '
                'Call Function to Get All Fields from XML
                '
                objxml.FuncGetXMLString(strxml, ColnEntVar, objData, strerrmsg, _ScrXmlSchema)

                strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")   'Added on 20080731
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                ' The mode decides the path. N, M and V get the branch check, and M and V also get
                ' the customer-existence check. Any other mode gets the second-line checks, and
                ' within those, NC, MC and GC also get the ID-proof, age and introducer-branch
                ' checks.
                mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

                ' ****************************validation of valid branch id***************************
                If mode = "N" Or mode = "M" Or mode = "V" Then

                    ' Reads the first row of CUS_tCusMst, so the parsed XML must contain at least
                    ' one row in that table.
                    strValue = objData.Tables("CUS_tCusMst").Rows(0).Item("BrID")
                    TblNm_Error = "CUS_tCusMst"
                    ColNm = "BrId"
                    Dim ObjSAMCommon As New DAL_SAMCommon
                    Dim strOprBrId As String = objData.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                    ' Validates the customer's branch against the operating branch from TBLCONTROL
                    ' and the current menu id.
                    Dim Isbrvalid As Boolean = ObjSAMCommon.FnIsValidBrId(struniqueid, strValue, strOprBrId, strScreen)

                    If Isbrvalid = False Then
                        ' Message pattern used throughout: fetch the column's caption, fetch the
                        ' message text for the code in the user's language, merge them with
                        ' FnAssgnMsgParam, then append the result to strerrmsg as a VALIDATION
                        ' entry.
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm_Error, ColNm)
                        strMsgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        Dim strMsgParam As String
                        strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsgParam, "")
                        errormessage(1) = strerrmsg
                        returnarray(0) = "0"
                    End If
                    ' Clears the working fields so a caption from this check cannot leak into the
                    ' next one.
                    TblNm_Error = ""
                    ColNm = ""
                    strCaption = ""
                    strMsgText = ""
                End If
                '********************branch validation end here****************************
                '**validation for existence of member in both discrepency and custdetl
                If mode = "M" Or mode = "V" Then
                    Dim strcusid As Object = objData.Tables("CUS_tCusMst").Rows(0).Item("CusID")
                    TblNm_Error = "CUS_tCusMst"
                    ColNm = "CusID"
                    ' A "0" in element 0 means the customer id was not found. That raises V025,
                    ' the same code as the branch failure, but with the CusID caption.
                    errormessage = objDAL.FunCusIDChk(struniqueid, strcusid)
                    If errormessage(0) = "0" Then 'member id not exists in the database
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm_Error, ColNm)
                        strMsgText = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        Dim strMsgParam As String
                        strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgText)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsgParam, "")
                        errormessage(1) = strerrmsg
                        returnarray(0) = "0"
                    End If

                End If
                '********************END****************************
                strValue = ""
                'Second Line Validation 
                '*****check whether mailing address exists*********
                If mode <> "N" And mode <> "M" And mode <> "V" Then
                    ' Second-line validations, which run only when the mode is none of N, M or V.
                    strValue = ""
                    TblNm_Error = "TBLCONTROL"
                    ColNm = "Address"
                    ' An empty mailing address in the control table raises V001 against the
                    ' Address caption.
                    If objData.Tables("TBLCONTROL").Rows(0).Item("Address") = "" Then
                        strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm_Error, ColNm)
                        strMsgText = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgText), "")
                        errormessage(1) = strerrmsg
                        returnarray(0) = "0"
                    End If
                    ' The constitution code is checked only when it is non-empty. An empty code
                    ' skips the lookup and raises nothing.
                    strValue = objData.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                    TblNm_Error = "CUS_tCusMst"
                    ColNm = "ConstCode"
                    '******check constitution existence *****
                    If strValue <> "" Then

                        ' FuncIsValidConstitution signals an unknown code with "0" in element 0,
                        ' which raises V002.
                        errormessage = objdalcom.FuncIsValidConstitution(struniqueid, strValue)
                        If errormessage(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm_Error, ColNm)

                            strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strMsgParam As String
                            strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                            errormessage(1) = strerrmsg
                            returnarray(0) = "0"
                        End If

                    End If

                    '******check constitution existence *****
                    If objData.Tables("CUS_tCusMst").Rows(0).Item("CustomerType") = "Member" Then
                        ' Only customers of type "Member" get the share-account checks for
                        ' constituent and product. These checks need a first row in
                        ' CUS_tShrAcctMst.
                        TblNm_Error = ""
                        ColNm = ""
                        strCaption = ""
                        strMsgText = ""
                        strValue = ""
                        strValue = objData.Tables("CUS_tShrAcctMst").Rows(0).Item("Constituent")
                        TblNm_Error = "CUS_tShrAcctMst"
                        ColNm = "Constituent"
                        If strValue <> "" Then
                            errormessage = objdalcom.FuncIsValidConstituent(struniqueid, strValue)
                            If errormessage(0) = "0" Then
                                strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm_Error, ColNm)
                                strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim strMsgParam As String
                                strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                                errormessage(1) = strerrmsg
                                returnarray(0) = "0"
                            End If

                        End If
                        TblNm_Error = ""
                        ColNm = ""
                        strCaption = ""
                        strMsgText = ""
                        strValue = ""
                        strValue = objData.Tables("CUS_tShrAcctMst").Rows(0).Item("PrdID")
                        TblNm_Error = "CUS_tShrAcctMst"
                        ColNm = "PrdID"
                        If strValue <> "" Then
                            ' The product id is validated through the transfer-details DAL rather
                            ' than the common DAL. A "0" result again raises V002.
                            errormessage = objDAL.FuncIsValidProduct(struniqueid, strValue)
                            If errormessage(0) = "0" Then
                                strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm_Error, ColNm)
                                strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim strMsgParam As String
                                strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgText)

                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                                errormessage(1) = strerrmsg
                                returnarray(0) = "0"
                            End If
                        End If
                    End If
                    TblNm_Error = ""
                    ColNm = ""
                    strCaption = ""
                    strMsgText = ""
                    strValue = ""
                    ' The introducer must be an existing customer id. In the NC, MC and GC modes
                    ' it is checked again below, together with its branch.
                    strValue = objData.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                    TblNm_Error = "CUS_tCusMst"
                    ColNm = "IntroducerID"

                    If strValue <> "" Then
                        errormessage = objdalcom.FuncIsValidCusID(struniqueid, strValue)
                        If errormessage(0) = "0" Then
                            strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm_Error, ColNm)
                            strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strMsgParam As String
                            strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgText)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                            errormessage(1) = strerrmsg
                            returnarray(0) = "0"
                        End If
                    End If
                    '********** check unique id proof **********
                    If mode = "NC" Or mode = "MC" Or mode = "GC" Then
                        ' ID-proof check for the NC, MC and GC modes. The ID grid is sent as XML
                        ' to the DAL, and each error row it returns becomes its own message.
                        Dim strIDProofXmlData As String
                        Dim dsIDProof As New DataSet
                        Dim dsIDProofXmlData As New DataSet
                        TblNm_Error = "CUS_tMemTypes"
                        ColNm = "IdShrtDescr"

                        ' Passing the grid XML through a DataSet and back normalizes it before the
                        ' entity replacements below.
                        strIDProofXmlData = objData.Tables("CUS_tMemTypes").Rows(0).Item("Description_GrdXml")
                        dsIDProof = ObjTTdll.FnXMLToDS(strIDProofXmlData, "")
                        strIDProofXmlData = ObjTTdll.FnDSToXML(dsIDProof)

                        ' Un-escapes the grid XML that arrives inside Description_GrdXml, at both
                        ' single and double escape depth, so FuncIsValidIDProof receives tags
                        ' rather than entity text.
                        strIDProofXmlData = Replace(strIDProofXmlData, "&lt;", "<")
                        strIDProofXmlData = Replace(strIDProofXmlData, "&gt;", ">")
                        strIDProofXmlData = Replace(strIDProofXmlData, "&amp;quot;", """")
                        strIDProofXmlData = Replace(strIDProofXmlData, "&amp;lt;", "<")
                        ' This replacement matches an escaped closing bracket followed by an
                        ' escaped CR LF, turning the whole run into a single ">" and dropping the
                        ' line break.
                        strIDProofXmlData = Replace(strIDProofXmlData, "&amp;gt;&amp;#xD;&amp;#xA;", ">")

                        ' If the grid text is empty after normalizing, no ID-proof check is made.
                        If strIDProofXmlData <> "" Then
                            errormessage = objDAL.FuncIsValidIDProof(struniqueid, strIDProofXmlData)
                            ' Unlike the other DAL checks here, "1" from FuncIsValidIDProof
                            ' means errors were found. Element (1) then holds XML rows with
                            ' ERRORNO, CTRL and VALUE columns.
                            If errormessage(0) = "1" Then
                                dsIDProofXmlData = ObjTTdll.FnXMLToDS(errormessage(1), "")
                                Dim IDProofX As Integer
                                Dim strIdErrMsg As String
                                ' Each returned row becomes one message. FnGetMsg resolves the
                                ' ERRORNO text for the CTRL caption, the row's VALUE is added
                                ' after a space, and the row's ERRORNO is used as the message
                                ' code.
                                For IDProofX = 0 To dsIDProofXmlData.Tables(0).Rows.Count - 1
                                    strIdErrMsg = objxml.FnGetMsg(dsIDProofXmlData.Tables(0).Rows(IDProofX).Item("ERRORNO"), strlang, dsIDProofXmlData.Tables(0).Rows(IDProofX).Item("CTRL"), TblNm_Error, _ScrXmlCaption)
                                    strIdErrMsg = (strIdErrMsg & " ") + dsIDProofXmlData.Tables(0).Rows(IDProofX).Item("VALUE")
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIDProofXmlData.Tables(0).Rows(IDProofX).Item("ERRORNO"), "VALIDATION", strIdErrMsg, "")
                                Next

                                ' Turns this DAL's "1 means errors" result into the "0 means
                                ' failure" rule used by the check that follows, and puts the built
                                ' messages in element 1.
                                errormessage(0) = "0"
                                errormessage(1) = strerrmsg
                            End If
                            ' Any "0" here marks the submission as failed, whether it came from
                            ' the conversion above or straight from FuncIsValidIDProof.
                            If errormessage(0) = "0" Then
                                returnarray(0) = "0"
                            End If

                        End If
                        TblNm_Error = ""
                        ColNm = ""
                        strCaption = ""
                        strMsgText = ""
                        strValue = ""
                        '********* check member age ************
                        Dim dtMemDOB As Date
                        Dim dtAppnDate As Date
                        Dim intAge_Flag As Integer

                        ' Both values are converted from the DataRow items to Date. The age rules
                        ' compare the date of birth with the business date, not the system date.
                        dtMemDOB = objData.Tables("CUS_tCusMst").Rows(0).Item("DOB")
                        dtAppnDate = objData.Tables("TBLCONTROL").Rows(0).Item("BusnsDate")

                        ' For constitution code "17", being 18 or older is an error. DateDiff in
                        ' months counts month boundaries crossed, so more than 216 months sets
                        ' flag 0. Exactly 216 months sets flag 0 when the business day of month is
                        ' on or after the birth day, or exactly one day before it. Example: birth
                        ' on day 15 and business date on day 14 of the month 216 months later
                        ' gives flag 0 and raises V261. Day 13 gives flag 1, which passes.
                        If objData.Tables("CUS_tCusMst").Rows(0).Item("ConstCode") = "17" Then
                            If DateDiff(DateInterval.Month, dtMemDOB, dtAppnDate) >= 216 Then
                                If DateDiff(DateInterval.Month, dtMemDOB, dtAppnDate) = 216 Then
                                    If dtAppnDate.Day >= dtMemDOB.Day Then
                                        intAge_Flag = 0
                                    Else
                                        If dtAppnDate.Day = dtMemDOB.Day - 1 Then
                                            intAge_Flag = 0
                                        Else
                                            intAge_Flag = 1
                                        End If
                                    End If
                                Else
                                    intAge_Flag = 0
                                End If
                            Else
                                intAge_Flag = 1
                            End If
                            ' Flag 0 raises V261 with the bare resource text. No caption is merged
                            ' in, although the table and column fields are set.
                            If intAge_Flag = 0 Then
                                TblNm_Error = "CUS_tCusMst"
                                ColNm = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                errormessage(1) = strerrmsg
                                returnarray(0) = "0"
                            End If
                        Else
                            Dim strconstitution As String
                            Dim strConstDetails(2) As String

                            strconstitution = objData.Tables("CUS_tCusMst").Rows(0).Item("ConstCode")
                            ' Looks up the constitution type, and element 1 of the result is
                            ' compared with "Individual". Other types get no age check at all.
                            strConstDetails = objDAL.FuncConstTypeValidation(struniqueid, strconstitution)

                            If strConstDetails(1) = "Individual" Then
                                ' Age in completed years at the business date: under 18, or 125 and over, fails.
                                If dtMemDOB.AddYears(125) <= dtAppnDate Or dtMemDOB.AddYears(18) > dtAppnDate Then
                                    TblNm_Error = "CUS_tCusMst"
                                    ColNm = "DOB"
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                    errormessage(1) = strerrmsg
                                    returnarray(0) = "0"
                                End If
                            End If
                        End If
                        TblNm_Error = ""
                        ColNm = ""
                        strCaption = ""
                        strMsgText = ""
                        strValue = ""
                        Dim strIntroBrId As String
                        ' The introducer's branch is sent with the id, so an id that exists only
                        ' under another branch can still fail here with V048.
                        strValue = objData.Tables("CUS_tCusMst").Rows(0).Item("IntroducerID")
                        strIntroBrId = objData.Tables("CUS_tCusMst").Rows(0).Item("IntroBrID")
                        TblNm_Error = "CUS_tCusMst"
                        ColNm = "IntroducerID"
                        If strValue <> "" Then
                            errormessage = objDAL.FuncIsValidIntroId(struniqueid, strValue, strIntroBrId)
                            If errormessage(0) = "0" Then
                                strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm_Error, ColNm)
                                strMsgText = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                                Dim strMsgParam As String
                                strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strMsgParam, "")
                                errormessage(1) = strerrmsg
                                returnarray(0) = "0"
                            End If
                        End If
                    End If
                    TblNm_Error = ""
                    ColNm = ""
                    strCaption = ""
                    strMsgText = ""
                    strValue = ""

                    ' Staff flags "TS" and "RS" need a valid employee id. An empty EmpId skips the
                    ' check, and any other flag value skips it entirely.
                    If (objData.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "TS" Or objData.Tables("CUS_tCusMst").Rows(0).Item("WhetherStaff") = "RS") Then
                        strValue = objData.Tables("CUS_tCusMst").Rows(0).Item("EmpId")
                        If strValue <> "" Then
                            TblNm_Error = "CUS_tCusMst"
                            ColNm = "EmpId"
                            ' A "0" in element 0 means the employee id is unknown, which raises
                            ' V002 against the EmpId caption.
                            errormessage = objDAL.FuncIsValidEmpId(struniqueid, strValue)
                            If errormessage(0) = "0" Then
                                strCaption = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm_Error, ColNm)
                                strMsgText = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim strMsgParam As String
                                strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, strMsgText)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgParam, "")
                                errormessage(1) = strerrmsg
                                returnarray(0) = "0"
                            End If
                            TblNm_Error = ""
                            ColNm = ""
                            strCaption = ""
                            strMsgText = ""
                        End If
                    End If
                End If

                ' Collapses the status: "0" stays as it is, and anything else, including Nothing
                ' when no check failed, becomes "-1".
                If returnarray(0) = "0" Then
                    returnarray(0) = "0"
                Else
                    returnarray(0) = "-1"
                End If

                ' Element 1 is always the rebuilt screen XML carrying every message gathered
                ' above, even when the status is "-1".
                returnarray(1) = objxml.FuncSetXMLString(ColnEntVar, objData, strerrmsg)

                Return returnarray
            Catch

                ' Rethrows the caught exception unchanged, so callers see the original error and
                ' stack trace.
                Throw
            End Try
        End Function
        ''' <summary>
        ''' Checks through Fn_schkExists whether the branch and customer pair from the screen
        ''' already exists. A "0" from the DAL adds V017 as a PROCESS message and returns status
        ''' "0", and any other result returns "-1".
        ''' </summary>
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
            Try
                Dim objData As DataSet
                Dim ColnEntVar() As Collection
                Dim returnarray() As String
                Dim errormessage() As String
                Dim strBrId As String
                Dim strCusId As String

                objData = New DataSet()
                ReDim returnarray(2)
                ReDim errormessage(2)
                objxml.FuncGetXMLString(strxml, ColnEntVar, objData, strerrmsg, _ScrXmlSchema)

                ' The environment fields are refreshed here, and the language read below picks the
                ' text of the V017 message.
                strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")    'Added on 20080731
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
                '****call exists function*********
                strBrId = objData.Tables("CUS_tCusMst").Rows(0).Item("BrID")

                ' Table names in a DataSet are matched without regard to case when only one table
                ' matches, so this reads the same CUS_tCusMst table as the line above.
                strCusId = objData.Tables("Cus_tCusMst").Rows(0).Item("CusId")
                errormessage = objDAL.Fn_schkExists(strUniqueid, strBrId, strCusId)

                ' Element 1 of the DAL's array is overwritten with the rebuilt XML. The returned
                ' returnarray(1) is built separately below from the same strerrmsg, so it carries
                ' V017 as well.
                If errormessage(0) = "0" Then
                    errormessage(0) = "0"

                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                    errormessage(1) = strerrmsg

                    errormessage(1) = objxml.FuncSetXMLString(ColnEntVar, objData, strerrmsg)

                End If
                If errormessage(0) = "0" Then
                    returnarray(0) = "0"
                Else
                    returnarray(0) = "-1"
                End If
                ' Rebuilt on every path, so the caller always gets the screen XML, with or without
                ' the V017 message.
                returnarray(1) = objxml.FuncSetXMLString(ColnEntVar, objData, strerrmsg)

                Return returnarray
            Catch

                Throw
            End Try
        End Function
        ''' <summary>
        ''' Compares the screen's CheckSum with the stored one for cusid and returns the DAL's own
        ''' array, adjusted. Element 0 is "0" only when override is off and the DAL returned at
        ''' least one row. In that case element 1 becomes the screen XML with a V091 BREXCEPTIONS
        ''' message. Otherwise element 0 is "-1", except when override is on.
        ''' </summary>
        Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
            Try
                Dim objData As DataSet
                Dim ds As DataSet
                Dim ColnEntVar() As Collection
                Dim returnarray() As String
                Dim errormessage() As String
                Dim strCheckSum As String

                objData = New DataSet()
                ds = New DataSet()
                ReDim returnarray(2)
                ReDim errormessage(2)
                objxml.FuncGetXMLString(strxml, ColnEntVar, objData, strerrmsg, _ScrXmlSchema)
                ' The checksum comes from the first CUS_tCusMst row, while the customer id is the
                ' separate cusid argument rather than a value from the XML.
                strCheckSum = objData.Tables("CUS_tCusMst").Rows(0).Item("CheckSum")

                errormessage = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strCheckSum, cusid)

                ' An empty element 1 from the DAL means nothing was returned to inspect, so the
                ' result is "-1".
                If Not (errormessage(1) = "") Then
                    ds = ObjTTdll.FnXMLToDS(errormessage(1), "")
                    ' When override is allowed, the DAL's array goes back exactly as received, so
                    ' element 0 holds whatever the DAL set.
                    If AllowOverride = False Then

                        ' Both a missing table and a table with zero rows count as a pass and give
                        ' "-1".
                        If (ds.Tables.Count > 0) Then
                            If (ds.Tables(0).Rows.Count > 0) Then
                                errormessage(0) = "0"

                                ' The message text is always read in "en-US", not in the user's
                                ' language, because this function does not read evUsrBrwLang.
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                                errormessage(1) = strerrmsg

                                errormessage(1) = objxml.FuncSetXMLString(ColnEntVar, objData, strerrmsg)
                            Else
                                errormessage(0) = "-1"
                            End If
                        Else
                            errormessage(0) = "-1"
                        End If
                    Else
                        Return errormessage
                    End If
                Else
                    errormessage(0) = "-1"
                End If
                Return errormessage
            Catch

                Throw
            End Try
        End Function
        ''' <summary>
        ''' Caption XML read when building messages in FnKeyvaldtn, including the ID-proof messages
        ''' from FnGetMsg. Set it before calling FnKeyvaldtn.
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
