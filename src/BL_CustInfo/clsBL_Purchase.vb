' Runs checks on an XML request message: each public function parses it with the schema held in
' ScrXmlSchema into header entries and a DataSet, reads fields from the first row of the
' TBLCONTROL table, and answers with a String array. FnKeyvaldtn asks DAL_SAMCommon about the
' branch pair, FnChkExists reads the branch, product and account keys, and FnChkSum sends the
' CheckSum and a customer id to clsDAL_CustomerMaster. In the results this class builds, element 0
' is "0" when a message was appended to strerrmsg and "-1" otherwise. Header values, language and
' strerrmsg are fields shared by all calls on one instance, so ScrXmlSchema, and ScrXmlCaption for
' FnKeyvaldtn, must be set before calling.
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
Imports WELNONO.DAL_WELNONO.clsWELNONO
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONO.BL_CustInfo
Imports WELNONO.CUS.DAL.clsDAL_CusComFunctions

Namespace BL_CustInfo
    Public Class ClsBL_Purchase
#Region "Defining Variables and Object"
        Private objErr As WELNONOFRW.FRW.TTErrorHandler.ErrorHandler = New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
        Private objDAL As WELNONO.DAL_CustInfo.clsDAL_CustomerMaster = New WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
        Private P_CnStr As String
        Private _ScrXmlSchema As String
        Private P_strType As String
        Private ObjWELNONO As WELNONO.DAL_WELNONO.clsWELNONO = New WELNONO.DAL_WELNONO.clsWELNONO
        Private objxml As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        ''' <summary>
        ''' Running message text: each function passes it to FuncGetXMLString, may extend it with
        ''' FuncAppendMessage and folds it into the returned XML; none of them clears it, so it is
        ''' instance state, not per call.
        ''' </summary>
        Private strerrmsg As String
        Private objWELNONOGEN As WELNONO.WELNONOGEN.clsWELNONOGEN = New WELNONO.WELNONOGEN.clsWELNONOGEN
        Private strScreen As String
        Private strcrtdby As String
        Private strcrtddt As String
        Private intResult As Integer
        Private struniqueid As String
        Private mode As String
        Private ObjTTdll As WELNONOFRW.FRW.TTDeveloper.StrManip = New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private strlang As String
        Private objdalcom As WELNONO.CUS.DAL.clsDAL_CusComFunctions = New WELNONO.CUS.DAL.clsDAL_CusComFunctions
        Private dsxml As DataSet
        Private strscreenxml As String
        Private intA As Integer
        Private _ScrXmlCaption As String
        Private strCrtdDtTime As String
#End Region
#Region "Class Properties"
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property
        ''' <summary>
        ''' Parses the message, reads the header entries and, for tags N, M and V only, checks that
        ''' the operating branch OprBrId may act on TBLCONTROL's BrID; if not, V025 and "0".
        ''' </summary>
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

            Dim objcol() As Collection
            Dim ds As DataSet
            Dim I As Int32
            Dim strAccessCode As String = ""
            Dim strAccType As String = ""
            Dim BrId As String
            Dim Opr_BrId As String
            Dim ErrStatus() As String
            Dim ErrMsg As String
            Dim arrResult() As String
            Dim strKeyField As String
            Dim strCaptionTbl As String
            Dim tblName As String
            Dim tblNameOut As String
            Dim retobjCC As Boolean

            Try
                ds = New DataSet()
                ' New String(2) {} holds three elements, 0 to 2, all Nothing; only 0 and 1 are
                ' written, and ErrStatus(0) stays Nothing unless the branch check fails.
                arrResult = New String(2) {}
                ErrStatus = New String(2) {}

                ' objcol receives the header entries read below and ds the body tables;
                ' DataSet.Tables returns Nothing for an absent TBLCONTROL, so the later row access
                ' throws.
                objxml.FuncGetXMLString(strxml, objcol, ds, strerrmsg, _ScrXmlSchema)

                strScreen = objWELNONOGEN.FnRtnEntColValue(objcol, "evMnuId")
                strcrtdby = objWELNONOGEN.FnRtnEntColValue(objcol, "evUsrId")
                strcrtddt = objWELNONOGEN.FnRtnEntColValue(objcol, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(objcol, "evDateTime")

                struniqueid = strScreen & strcrtdby & strCrtdDtTime

                strlang = objWELNONOGEN.FnRtnEntColValue(objcol, "evUsrBrwLang")
                ' The id passed to FnIsValidBrId joins menu id, user id and log date with no
                ' separator, e.g. "M1", "U2" and "L3" give "M1U2L3"; it replaces the ByVal
                ' argument, so the caller's value is left as it was.
                struniqueid = strScreen & strcrtdby & strcrtddt
                mode = objWELNONOGEN.FnRtnEntColValue(objcol, "evOprtnTag")
                ' Only the N, M and V tags touch TBLCONTROL here. Any other tag skips it, so a
                ' message without that table gets through this step.
                If mode = "N" Or mode = "M" Or mode = "V" Then

                    ' Only row 0 counts; an empty table throws IndexOutOfRangeException and a
                    ' DBNull BrID or OprBrId fails the implicit String conversion, both rethrown
                    ' by the Catch.
                    BrId = ds.Tables("TBLCONTROL").Rows(0)("BrID")
                    strCaptionTbl = "TBLCONTROL"
                    strKeyField = "BrId"
                    Dim objSAMCommon As DAL_SAMCommon
                    objSAMCommon = New DAL_SAMCommon
                    Opr_BrId = ds.Tables("TBLCONTROL").Rows(0)("OprBrId")
                    ' A False answer files V025 under VALIDATION, in the evUsrBrwLang language,
                    ' with the caption ScrXmlCaption gives for TBLCONTROL.BrId passed to
                    ' FnAssgnMsgParam together with the message text.
                    If objSAMCommon.FnIsValidBrId(struniqueid, BrId, Opr_BrId, strScreen) = False Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strCaptionTbl, strKeyField), ObjTTdll.FNReadResource("V025", strlang, "MSG")), "")
                        ErrStatus(0) = "0"
                    End If

                    strCaptionTbl = ""
                    strKeyField = ""
                    tblName = ""
                    tblNameOut = ""
                End If


                ' E.g. a failed branch check yields {"0", xml, Nothing}; tag "D" or a passing
                ' check yields {"-1", xml, Nothing}.
                If ErrStatus(0) = "0" Then
                    arrResult(0) = "0"
                Else
                    arrResult(0) = "-1"
                End If

                arrResult(1) = objxml.FuncSetXMLString(objcol, ds, strerrmsg)
                Return arrResult

            Catch ex As Exception
                ' Bare Throw rethrows the same exception with its stack trace, so parse and
                ' row-access failures reach the caller unchanged.
                Throw
            End Try
        End Function
        ''' <summary>
        ''' Checks for the existence of the record.
        ''' </summary>
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()

            Dim objcol() As Collection
            Dim ds As DataSet
            Dim I As Int32
            Dim strAccessCode As String = ""
            Dim strAccType As String = ""
            Dim BrId As String
            Dim PrdId As String
            Dim AccountId As String
            Dim ErrStatus() As String
            Dim ErrMsg As String
            Dim arrResult() As String

            Try
                ds = New DataSet()
                arrResult = New String(2) {}
                ErrStatus = New String(2) {}
                objxml.FuncGetXMLString(strxml, objcol, ds, strerrmsg, _ScrXmlSchema)

                strScreen = objWELNONOGEN.FnRtnEntColValue(objcol, "evMnuId")
                strcrtdby = objWELNONOGEN.FnRtnEntColValue(objcol, "evUsrId")
                strcrtddt = objWELNONOGEN.FnRtnEntColValue(objcol, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(objcol, "evDateTime")
                strlang = objWELNONOGEN.FnRtnEntColValue(objcol, "evUsrBrwLang")
                mode = objWELNONOGEN.FnRtnEntColValue(objcol, "evOprtnTag")

                ' These reads need TBLCONTROL with a first row holding BrID, PrdID and AccountID;
                ' a missing table, no rows or a DBNull value throws and is rethrown.
                BrId = ds.Tables("TBLCONTROL").Rows(0)("BrID")
                PrdId = ds.Tables("TBLCONTROL").Rows(0)("PrdID")
                AccountId = ds.Tables("TBLCONTROL").Rows(0)("AccountID")

                If ErrStatus(0) = "0" Then
                    ErrStatus(0) = "0"
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                    ErrStatus(1) = strerrmsg
                    ErrStatus(1) = objxml.FuncSetXMLString(objcol, ds, strerrmsg)
                End If
                If ErrStatus(0) = "0" Then
                    arrResult(0) = "0"
                Else
                    arrResult(0) = "-1"
                End If

                arrResult(1) = objxml.FuncSetXMLString(objcol, ds, strerrmsg)
                Return arrResult

            Catch ex As Exception
                Throw
            End Try
        End Function
#End Region
#Region "Check Sum Function"
        ''' <summary>
        ''' This Method Checks Check Sum
        ''' </summary>
        Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()

            Dim objcol() As Collection
            Dim ds As DataSet
            Dim dsEX As DataSet
            Dim I As Int32
            Dim chksum As String
            Dim ErrStatus() As String
            Dim ErrMsg As String
            Dim arrResult() As String


            Try
                ds = New DataSet()
                dsEX = New DataSet()
                arrResult = New String(2) {}
                ErrStatus = New String(2) {}
                objxml.FuncGetXMLString(strxml, objcol, ds, strerrmsg, _ScrXmlSchema)
                ' CheckSum is taken from row 0 of TBLCONTROL and fails the same way as the other
                ' reads when the table, row or value is missing.
                chksum = ds.Tables("TBLCONTROL").Rows(0)("CheckSum")
                ' The DAL's array replaces the local one, so the result's length and any element 2
                ' come from FuncCUS_sSelCheckSum; it needs at least two elements for the test
                ' below.
                ErrStatus = objDAL.FuncCUS_sSelCheckSum(strUniqueid, chksum, cusid)
                ' Nothing compares equal to "" in VB, so a Nothing or empty element 1 skips the
                ' row check and gives "-1".
                If ErrStatus(1) <> "" Then
                    dsEX = ObjTTdll.FnXMLToDS(ErrStatus(1), "")
                    ' E.g. the DAL returns {"x", rowsXml}: with AllowOverride False, one row gives
                    ' {"0", rebuilt XML with V091} and no rows gives {"-1", rowsXml}; with True
                    ' the array comes back as {"x", rowsXml}.
                    If AllowOverride = False Then
                        If dsEX.Tables.Count > 0 Then
                            If dsEX.Tables(0).Rows.Count > 0 Then
                                ErrStatus(0) = "0"
                                ' V091 goes under BREXCEPTIONS and is read with the fixed en-US
                                ' culture; this function never reads the header language, so
                                ' strlang could hold a value from an earlier call.
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                                ErrStatus(1) = strerrmsg
                                ErrStatus(1) = objxml.FuncSetXMLString(objcol, ds, strerrmsg)
                            Else
                                ErrStatus(0) = "-1"
                            End If
                        Else
                            ErrStatus(0) = "-1"
                        End If
                    Else
                        ' AllowOverride True hands back the DAL's array untouched, so found rows
                        ' are returned without V091 and element 0 keeps the DAL's value.
                        If AllowOverride = True Then
                            Return ErrStatus
                        Else
                            ErrStatus(0) = "-1"
                        End If
                    End If

                Else
                    ErrStatus(0) = "-1"
                End If
                Return ErrStatus
            Catch ex As Exception
                Throw
            End Try
        End Function
#End Region
#Region "Class Property"
        ''' <summary>
        ''' Caption source read only by FnKeyvaldtn, to label BrId in the V025 text; Nothing until
        ''' set.
        ''' </summary>
        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal Value As String)
                _ScrXmlCaption = Value
            End Set
        End Property
#End Region
    End Class
End Namespace
