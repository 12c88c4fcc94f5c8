' Validates customer master screen data that arrives as XML, and returns the outcome as XML with
' any messages appended. Each public function parses the XML with the screen schema into a DataSet
' and a node collection. It reads event values such as the operation tag and language, then runs
' checks against data-layer objects. Those objects answer with string arrays, and for most checks
' a "0" in slot 0 means the lookup failed. Failures are added to the strerrmsg field through
' FuncAppendMessage, with field captions taken from ScrXmlCaption and text from resource codes.
' Callers set ScrXmlSchema and ScrXmlCaption before calling.
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports WELNONO.DAL_CustInfo
Imports Microsoft.VisualBasic
Imports System.Xml.serialization

Namespace BL_CustInfo
    ''' <summary>
    ''' Event values and the message string are kept in fields, so each call overwrites what the
    ''' previous call left in them.
    ''' </summary>
    Public Class clsBL_CustomerMaster

#Region "Decelaration"
        Dim objErr As New FRW.TTErrorHandler.ErrorHandler
        ''' <summary>
        ''' Data-layer object for customer lookups: customer ID, product, ID proof, introducer,
        ''' employee, existence and checksum.
        ''' </summary>
        Dim objDAL As New clsDAL_CustomerMaster
        Dim P_CnStr As String
        ''' <summary>
        ''' The backing field _ScrXmlSchema of this auto-property is the schema that every parse in
        ''' this class uses.
        ''' </summary>
        Public Property ScrXmlSchema() As String
        Dim P_strType As String
        Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
        ''' <summary>
        ''' Parses incoming screen XML into a DataSet, appends coded messages and rebuilds the reply
        ''' XML.
        ''' </summary>
        Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
        ''' <summary>
        ''' Message text built up across checks: it is handed to FuncGetXMLString, then grown by
        ''' each FuncAppendMessage, so all failures of one call reach the returned XML.
        ''' </summary>
        Dim strerrmsg As String
        ''' <summary>
        ''' Reads single event values, such as evOprtnTag, from the parsed node collection.
        ''' </summary>
        Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Dim strScreen As String
        Dim strcrtdby As String
        Dim strcrtddt As String
        Dim intResult As Integer
        Dim struniqueid As String
        ''' <summary>
        ''' Operation tag from evOprtnTag that picks the checks FnKeyvaldtn runs: N, M and V take
        ''' the key checks, and any other value takes the field checks.
        ''' </summary>
        Dim mode As String
        ''' <summary>
        ''' Reads message text by code and language, and converts between XML and DataSets.
        ''' </summary>
        Dim ObjTTdll As New FRW.TTDeveloper.StrManip
        ''' <summary>
        ''' Browser language from evUsrBrwLang, used to choose message text.
        ''' </summary>
        Dim strlang As String
        ''' <summary>
        ''' Shared lookups for constitution, constituent and customer ID validity.
        ''' </summary>
        Dim objdalcom As New CUS.DAL.clsDAL_CusComFunctions
        Dim dsxml As DataSet
        Dim strscreenxml As String
        Dim intA As Integer
#End Region
        ''' <summary>
        ''' Runs the screen validations and returns an array in which slot 0 is "0" if any check
        ''' failed and "-1" otherwise, and slot 1 is the screen XML rebuilt with every appended
        ''' message. A failing check appends its message and carries on, so all problems are
        ''' reported together. Row 0 of each table read must exist, since it is indexed directly.
        ''' </summary>
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            Dim arrNodevaluecoll() As Collection = Nothing
            Try
                Dim ds As New DataSet

                Dim errDescription() As String = New String(2) {}
                Dim strValues() As String = New String(2) {}
                Dim strReturn As String
                Dim strFieldValue As String
                Dim strTable As String
                Dim strControl As String
                Dim strCaption As String
                Dim strMsg As String

                ' Fills ds and arrNodevaluecoll from the request XML using the screen schema;
                ' every later read comes from these.
                objxml.FuncGetXMLString(strxml, arrNodevaluecoll, ds, strerrmsg, _ScrXmlSchema)

                'code to get event values except Key values to do double validation in screen process function
                strScreen = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evMnuId")
                strcrtdby = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evUsrId")
                strcrtddt = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evDateTime")
                strlang = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evUsrBrwLang")
                mode = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evOprtnTag")

                '-- Code to take key value from Screen to perform double validation Ex: validExists-
                If (mode = "N" Or mode = "M" Or mode = "V") Then
                    strFieldValue = ds.Tables("CUS_tCusMst").Rows(0)("BrID")

                    '-- Code to do other Validations
                    strTable = "CUS_tCusMst"
                    strControl = "BrId"
                    Dim objSAMCom As New DAL_SAMCommon

                    Dim isValidbr As Boolean
                    Dim strOprBrId As String = ds.Tables("TBLCONTROL").Rows(0)("OprBrId")
                    ' FnIsValidBrId gets the entered branch, the operator's branch from TBLCONTROL
                    ' and the screen ID; False adds V025.
                    isValidbr = objSAMCom.FnIsValidBrId(struniqueid, strFieldValue, strOprBrId, strScreen)
                    If isValidbr = False Then
                        strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strControl)
                        strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        ' FnAssgnMsgParam fills the field caption into the resource text, so the
                        ' message names the field.
                        Dim strValue As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strValue, "")
                        errDescription(1) = strerrmsg
                        strValues(0) = "0"
                    End If
                    ' Working variables are cleared between checks so that a table, caption or
                    ' message from one check cannot carry into the next.
                    strTable = ""
                    strControl = ""
                    strCaption = ""
                    strMsg = ""
                End If


                ' Only modify and view need an existing customer, so the customer ID lookup is
                ' skipped for N.
                If (mode = "M" Or mode = "V") Then

                    'Checking CustomerID
                    Dim Custid As Object = ds.Tables("CUS_tCusMst").Rows(0)("CusID")

                    strTable = "CUS_tCusMst"
                    strControl = "CusID"
                    ' errDescription is replaced by the array FunCusIDChk returns; "0" in slot 0
                    ' marks an unknown customer ID and adds V025.
                    errDescription = objDAL.FunCusIDChk(struniqueid, Custid)
                    If errDescription(0) = "0" Then
                        strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strControl)
                        strMsg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        Dim strValue = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strValue, "")
                        errDescription(1) = strerrmsg
                        strValues(0) = "0"
                    End If

                End If
                strFieldValue = ""

                ' Any other tag, such as NC, MC or GC, runs the field-level checks; these run
                ' instead of the key checks above, never alongside them.
                If mode <> "N" And mode <> "M" And mode <> "V" Then
                    strFieldValue = ""
                    strTable = "TBLCONTROL"
                    strControl = "Address"
                    ' Address is required; an empty value adds V001.
                    If ds.Tables("TBLCONTROL").Rows(0)("Address") = "" Then
                        strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strControl)
                        strMsg = ObjTTdll.FNReadResource("V001", strlang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg), "")
                        errDescription(1) = strerrmsg
                        strValues(0) = "0"
                    End If

                    strFieldValue = ds.Tables("CUS_tCusMst").Rows(0)("ConstCode")
                    strTable = "CUS_tCusMst"
                    strControl = "ConstCode"
                    ' strFieldValue holds each value checked in turn. An empty value skips the lookup,
                    ' so blank optional fields pass.
                    If strFieldValue <> "" Then


                        ' An unknown constitution code adds V002, the same code that the
                        ' constituent, product, introducer and employee checks use.
                        errDescription = objdalcom.FuncIsValidConstitution(struniqueid, strFieldValue)
                        If errDescription(0) = "0" Then
                            strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strControl)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strValue = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strValue, "")
                            errDescription(1) = strerrmsg
                            strValues(0) = "0"
                        End If
                    End If

                    ' Share account fields in CUS_tShrAcctMst are read and checked only for
                    ' members.
                    If ds.Tables("CUS_tCusMst").Rows(0)("CustomerType") = "Member" Then

                        strTable = ""
                        strControl = ""
                        strCaption = ""
                        strMsg = ""
                        strFieldValue = ""
                        strFieldValue = ds.Tables("CUS_tShrAcctMst").Rows(0)("Constituent")
                        strTable = "CUS_tShrAcctMst"
                        strControl = "Constituent"
                        If strFieldValue <> "" Then
                            errDescription = objdalcom.FuncIsValidConstituent(struniqueid, strFieldValue)
                            If errDescription(0) = "0" Then
                                strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strControl)
                                strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim strValue = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strValue, "")
                                errDescription(1) = strerrmsg
                                strValues(0) = "0"
                            End If
                        End If

                        strTable = ""
                        strControl = ""
                        strCaption = ""
                        strMsg = ""
                        strFieldValue = ""
                        strFieldValue = ds.Tables("CUS_tShrAcctMst").Rows(0)("PrdID")
                        strTable = "CUS_tShrAcctMst"
                        strControl = "PrdID"
                        If strFieldValue <> "" Then
                            ' Product validity comes from objDAL rather than the shared lookup
                            ' object.
                            errDescription = objDAL.FuncIsValidProduct(struniqueid, strFieldValue)
                            If errDescription(0) = "0" Then
                                strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strControl)
                                strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim strValue = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strValue, "")
                                errDescription(1) = strerrmsg
                                strValues(0) = "0"
                            End If
                        End If
                    End If

                    strTable = ""
                    strControl = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""


                    strFieldValue = ds.Tables("CUS_tCusMst").Rows(0)("IntroducerID")
                    strTable = "CUS_tCusMst"
                    strControl = "IntroducerID"
                    If strFieldValue <> "" Then
                        ' This check only confirms the introducer exists as a customer; the NC, MC
                        ' and GC branch below checks it again together with its branch.
                        errDescription = objdalcom.FuncIsValidCusID(struniqueid, strFieldValue)
                        If errDescription(0) = "0" Then
                            strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strControl)
                            strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                            Dim strValue = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strValue, "")
                            errDescription(1) = strerrmsg
                            strValues(0) = "0"
                        End If
                    End If


                    ' ID proof, age and introducer-branch rules run only for these three tags.
                    If mode = "NC" Or mode = "MC" Or mode = "GC" Then


                        '--- Validate ID proof code 


                        Dim dsIdProof = New DataSet
                        Dim dsIdProofErr = New DataSet

                        strTable = "CUS_tMemTypes"
                        strControl = "IdShrtDescr"


                        Dim strIDproof As String
                        strIDproof = ds.Tables("CUS_tMemTypes").Rows(0)("Description_GrdXml")
                        ' Description_GrdXml holds the ID proof grid as XML text, which is passed
                        ' through a DataSet before the unescaping below.
                        dsIdProof = ObjTTdll.FnXMLToDS(strIDproof, "")

                        ' The grid XML goes into a DataSet and back out, and then its escaped
                        ' markup is unwrapped. The single escapes "&lt;" and "&gt;" are replaced
                        ' first, then the double-escaped quote, "<" and the escaped ">" followed
                        ' by CR LF. The single patterns cannot match inside the double-escaped
                        ' ones, so this order leaves those for the later steps.
                        strIDproof = Replace(Replace(Replace(Replace(Replace(ObjTTdll.FnDSToXML(dsIdProof), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")

                        ' An empty grid after unescaping skips the ID proof lookup.
                        If strIDproof <> "" Then

                            ' For this lookup slot 0 works the other way: "1" means slot 1 carries
                            ' an XML list of errors, each row with ERRORNO, CTRL and VALUE.
                            errDescription = objDAL.FuncIsValidIDProof(struniqueid, strIDproof)
                            If errDescription(0) = "1" Then
                                dsIdProofErr = ObjTTdll.FnXMLToDS(errDescription(1), "")

                                Dim strIdMsg As String
                                For intcount As Integer = 0 To dsIdProofErr.Tables(0).Rows.Count - 1
                                    ' Each error row becomes one message: the text for its number
                                    ' with the caption of its CTRL, followed by the offending
                                    ' VALUE.
                                    strIdMsg = objxml.FnGetMsg(dsIdProofErr.Tables(0).Rows(intcount).Item("ERRORNO"), strlang, dsIdProofErr.Tables(0).Rows(intcount).Item("CTRL"), strTable, _ScrXmlCaption)

                                    strIdMsg = strIdMsg + " " + dsIdProofErr.Tables(0).Rows(intcount).Item("VALUE")

                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsIdProofErr.Tables(0).Rows(intcount).Item("ERRORNO"), "VALIDATION", strIdMsg, "")

                                Next

                                ' Slot 0 is set to "0" so the shared failure test below catches
                                ' it; a "0" returned directly by the lookup also fails the screen,
                                ' but adds no message.
                                errDescription(0) = "0"
                                errDescription(1) = strerrmsg

                            End If
                            If errDescription(0) = "0" Then
                                strValues(0) = "0"
                            End If
                        End If


                        strTable = ""
                        strControl = ""
                        strCaption = ""
                        strMsg = ""
                        strFieldValue = ""


                        'Check for DOB
                        Dim Indiv_DOB As Date = ds.Tables("CUS_tCusMst").Rows(0)("DOB")
                        Dim BusDate As Date = ds.Tables("TBLCONTROL").Rows(0)("BusnsDate")
                        ' Declared locally, so this check leaves the class field of the same name
                        ' untouched.
                        Dim intResult As Integer
                        ' For constitution code 17, V261 is raised once the person has reached 18
                        ' years at the business date.
                        If ds.Tables("CUS_tCusMst").Rows(0)("ConstCode") = "17" Then


                            ' DateDiff in months counts calendar month boundaries and ignores
                            ' days, so exactly 216 months (18 years) is settled by comparing days.
                            ' For example, a DOB on the 10th and a business date on the 9th, 216
                            ' boundaries later, gives intResult 0 and adds V261; on the 8th it
                            ' gives 1 and passes.
                            If DateDiff(DateInterval.Month, Indiv_DOB, BusDate) >= 216 Then
                                If DateDiff(DateInterval.Month, Indiv_DOB, BusDate) = 216 Then
                                    If BusDate.Day >= Indiv_DOB.Day Then
                                        intResult = 0
                                    ElseIf BusDate.Day = Indiv_DOB.Day - 1 Then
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


                            ' intResult 0 means the age condition was met; V261 is added without a
                            ' field caption.
                            If intResult = 0 Then
                                strTable = "CUS_tCusMst"
                                strControl = "DOB"
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                errDescription(1) = strerrmsg
                                strValues(0) = "0"
                            End If

                        Else

                            Dim strConstcode As String
                            Dim strConstcode_value(2) As String

                            strConstcode = ds.Tables("CUS_tCusMst").Rows(0)("ConstCode")

                            ' The constitution type is looked up by code; slot 1 holds its type
                            ' name, and only "Individual" gets the age range check.
                            strConstcode_value = objDAL.FuncConstTypeValidation(struniqueid, strConstcode)

                            If strConstcode_value(1) = "Individual" Then
                                ' Age in completed years at the business date: under 18, or 125 and over, fails.
                                If Indiv_DOB.AddYears(125) <= BusDate Or Indiv_DOB.AddYears(18) > BusDate Then
                                    strTable = "CUS_tCusMst"
                                    strControl = "DOB"
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V261", "VALIDATION", ObjTTdll.FNReadResource("V261", strlang, "MSG"), "")
                                    errDescription(1) = strerrmsg
                                    strValues(0) = "0"
                                End If
                            End If

                        End If

                        strTable = ""
                        strControl = ""
                        strCaption = ""
                        strMsg = ""
                        strFieldValue = ""

                        'To check whether introducer IDs are valid for all customer type

                        strFieldValue = ds.Tables("CUS_tCusMst").Rows(0)("IntroducerID")
                        ' The introducer's branch is passed along, so an ID that passed the plain
                        ' customer check above can still fail here with V048.
                        Dim intrbrid As String = ds.Tables("CUS_tCusMst").Rows(0)("IntroBrID")
                        strTable = "CUS_tCusMst"
                        strControl = "IntroducerID"

                        If strFieldValue <> "" Then
                            errDescription = objDAL.FuncIsValidIntroId(struniqueid, strFieldValue, intrbrid)

                            If errDescription(0) = "0" Then
                                strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strControl)
                                strMsg = ObjTTdll.FNReadResource("V048", strlang, "MSG")
                                Dim strValue = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V048", "VALIDATION", strValue, "")
                                errDescription(1) = strerrmsg
                                strValues(0) = "0"
                            End If
                        End If

                    End If

                    'Code Added to allow Staff ID only for Relationship and restrict for non relationship'

                    strTable = ""
                    strControl = ""
                    strCaption = ""
                    strMsg = ""
                    strFieldValue = ""
                    ' Employee IDs are looked up only when WhetherStaff is TS or RS, and an empty
                    ' EmpId skips the lookup.
                    If ds.Tables("CUS_tCusMst").Rows(0)("WhetherStaff") = "TS" Or ds.Tables("CUS_tCusMst").Rows(0)("WhetherStaff") = "RS" Then

                        strFieldValue = ds.Tables("CUS_tCusMst").Rows(0)("EmpId")
                        If strFieldValue <> "" Then
                            strTable = "CUS_tCusMst"
                            strControl = "EmpId"
                            errDescription = objDAL.FuncIsValidEmpId(struniqueid, strFieldValue)
                            If errDescription(0) = "0" Then

                                strCaption = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strControl)
                                strMsg = ObjTTdll.FNReadResource("V002", strlang, "MSG")
                                Dim strValue = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strCaption, strMsg)
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strValue, "")
                                errDescription(1) = strerrmsg
                                strValues(0) = "0"

                            End If
                            strTable = ""
                            strControl = ""
                            strCaption = ""
                            strMsg = ""
                        End If
                    End If


                End If

                ' Every failed check set slot 0 to "0"; otherwise it becomes "-1", so callers read
                ' "0" as failure.
                If strValues(0) = "0" Then
                    strValues(0) = "0"
                Else
                    strValues(0) = "-1"
                End If
                ' The reply XML is rebuilt from the parsed nodes and ds, with all appended
                ' messages included.
                strValues(1) = objxml.FuncSetXMLString(arrNodevaluecoll, ds, strerrmsg)
                Return strValues

            Catch Exe As Exception
                ' Throw without an operand rethrows the caught exception with its original stack
                ' trace.
                Throw
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Checks whether the branch and customer pair already exists, and returns the same shape
        ''' as FnKeyvaldtn: slot 0 is "0" on failure and "-1" otherwise, and slot 1 is the reply
        ''' XML. The event values it reads only go into fields; the check itself uses just BrID and
        ''' CusId.
        ''' </summary>
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
            Dim arrNodevaluecoll() As Collection = Nothing
            Try
                Dim ds As New DataSet
                Dim errDescription() As String = New String(2) {}
                Dim strValues() As String = New String(2) {}
                Dim strBrID As String
                Dim strCusID As String
                objxml.FuncGetXMLString(strxml, arrNodevaluecoll, ds, strerrmsg, _ScrXmlSchema)

                'code to get event values except Key values to do double validation in screen process function
                strScreen = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evMnuId")
                strcrtdby = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evUsrId")
                strcrtddt = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evDateTime")
                strlang = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evUsrBrwLang")
                mode = objWELNONOGEN.FnRtnEntColValue(arrNodevaluecoll, "evOprtnTag")
                strBrID = ds.Tables("CUS_tCusMst").Rows(0)("BrID")
                ' The table is named here with different letter case; DataTableCollection falls
                ' back to a case-insensitive match when no exact name matches.
                strCusID = ds.Tables("Cus_tCusMst").Rows(0)("CusId")

                ' A "0" from Fn_schkExists adds V017 under the PROCESS category rather than
                ' VALIDATION.
                errDescription = objDAL.Fn_schkExists(strUniqueid, strBrID, strCusID)
                If errDescription(0) = "0" Then
                    errDescription(0) = "0"
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                    errDescription(1) = strerrmsg
                    errDescription(1) = objxml.FuncSetXMLString(arrNodevaluecoll, ds, strerrmsg)
                End If
                If errDescription(0) = "0" Then
                    strValues(0) = "0"
                Else
                    strValues(0) = "-1"
                End If

                ' Slot 1 is built from strerrmsg, so it carries V017 whenever that message was
                ' added.
                strValues(1) = objxml.FuncSetXMLString(arrNodevaluecoll, ds, strerrmsg)
                Return strValues

            Catch Exe As Exception
                Throw
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Checks the screen's CheckSum for cusid through the data layer and returns the lookup's
        ''' own array. Without override, slot 0 becomes "0" when the lookup returned XML whose first
        ''' table has rows, with slot 1 replaced by reply XML carrying V091; otherwise it is "-1".
        ''' With override, the lookup array is returned unchanged.
        ''' </summary>
        Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
            Dim arrNodevaluecoll() As Collection = Nothing
            Try
                Dim ds As New DataSet
                Dim ds1 As New DataSet
                Dim errDescription() As String = New String(2) {}
                Dim strValues() As String = New String(2) {}
                Dim checksum As String
                Dim checksum_value As String
                objxml.FuncGetXMLString(strxml, arrNodevaluecoll, ds, strerrmsg, _ScrXmlSchema)
                ' Unlike the other functions, no event values are read here.
                checksum = ds.Tables("CUS_tCusMst").Rows(0)("CheckSum")
                errDescription = objDAL.FuncCUS_sSelCheckSum(strUniqueid, checksum, cusid)

                If errDescription(1) <> "" Then

                    ' Slot 1 of the lookup result is XML, and the rows of its first table decide
                    ' whether V091 is reported.
                    ds1 = ObjTTdll.FnXMLToDS(errDescription(1), "")
                    If Not AllowOverride Then
                        If ds1.Tables.Count > 0 Then
                            If ds1.Tables(0).Rows.Count > 0 Then
                                errDescription(0) = "0"

                                ' The message text is always read in en-US, not in the user's
                                ' language.
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                                errDescription(1) = strerrmsg
                                errDescription(1) = objxml.FuncSetXMLString(arrNodevaluecoll, ds, strerrmsg)
                            Else
                                errDescription(0) = "-1"
                            End If
                        Else
                            errDescription(0) = "-1"
                        End If


                    ElseIf AllowOverride Then
                        ' Override returns the lookup's array exactly as it came back, including
                        ' whatever slot 0 it set.
                        Return errDescription
                    Else
                        errDescription(0) = "-1"
                    End If
                Else
                    errDescription(0) = "-1"
                End If

                Return errDescription


            Catch Exe As Exception
                Throw
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Caption XML that FnReadCaption and FnGetMsg read to name the field in each message.
        ''' </summary>
        Private _ScrXmlCaption As String
        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal Value As String)
                _ScrXmlCaption = Value
            End Set
        End Property
        ''' <summary>
        ''' Set from evDateTime at the start of FnKeyvaldtn and FnChkExists.
        ''' </summary>
        Dim strCrtdDtTime As String


    End Class
End Namespace
