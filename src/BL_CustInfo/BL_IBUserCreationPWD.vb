Imports THEMEPROCBS.THEMEPROCBSGEN
Imports TTDataAccess
Imports THEMEPROCBS.BSmain.BLCommon
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Namespace BL_CustInfo
''' <summary>
''' Screen validator. Each public entry point parses the screen XML, runs its checks and returns a
''' string array. Element 0 is "-1" when every check passed and "0" when any failed. Element 1 is
''' the screen XML rebuilt with the accumulated error messages.
''' </summary>
Public Class BL_IBUserCreationPWD

    ' Layer                     : Business Rules
    ' Programming Standards : VB.NET COM+ Project
    ' Creation Date         : 18 Nov 2006
    'Purpose:         To be invoked as Business Services
    'Incoming Parameters
    'strXML : XML String
    'Return Values : XML String with Error Message


#Region " Private variables for storing common values "
    ''' <summary>
    ''' Copied into element 0 of the returned array. It starts at -1 (pass) and is set to 0 on any
    ''' failure.
    ''' </summary>
    Private IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String
    Private XMLCaption As String
    Private strBsnsXML As String
    ''' <summary>
    ''' Error messages are read from resources in this language. Only FnKeyvaldtn and FnChkExists
    ''' change it, from evUsrBrwLang, and the new value stays for later calls on the same instance.
    ''' </summary>
    Private strLang As String = "en-US"
    Private dsHdrDet As DataSet
    Private dsDep As DataSet
    Private colParam As Collection
    ''' <summary>
    ''' All call state lives in these fields, so one instance must not serve concurrent calls.
    ''' </summary>
    Private ColnEntVar() As Collection

    Private inti As Integer
    Private objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objBSyGen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Private objBsnscmp As New clsBusnsOprtnComp
    Private objDAL As New WELNONO.DAL_CustInfo.DAL_IBUserCreationPWD
    Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN

#End Region


    ''' <summary>
    ''' Must be set before any validation call, because each one passes it to FuncGetXMLString to
    ''' parse the screen XML.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property
    ' This function does the following. 
    'a)Calls FnGetXMLString() to fill ColnEntVar collection and Ds with XML data
    'c)Calls the function FnAppendMessage to Validate XML data 
    'd)Calls the function FnSetXMLString to set the XML string
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            '***Variables Initialization
            IntResult = -1
            ' Both flags are reset here so a reused instance does not carry an earlier failure
            ' into this call.
            StrLclRet(0) = "-1"

            '***End Initialization
            dsDep = New DataSet

            '***Populate Collection and Dataset
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, Me.XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBsnsXML = CStr(dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML"))
            '***Build Header XML from
            dsHdrDet = New DataSet
            ' The screen XML must carry a TBLCONTROL table with at least one row holding BOXML and
            ' a numeric HdrCnt, otherwise this throws before any check runs.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)

            '***Now process each row 
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                '***Now perform business validation
                '***Check whether the branch exists and that is not logically deleted
                Dim objSAMCommon As New DAL_SAMCommon
                ' Branch check against the log-in branch and menu. On failure it flags the result
                ' and appends V012 at once.
                Dim bResult As Boolean = objSAMCommon.FnIsValidBrId(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti).Item("BrID")), strOprBrID, strMnuID)
                If bResult = True Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    ' FuncAppendMessage returns the whole accumulated message text, so the result
                    ' is assigned back to StrErrMsg.
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If

                '***Checking  Product ID , if it is not valid set error message
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti).Item("PrdID"))) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If
                'Check whether Account Exist or Not
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti).Item("BrID")), CStr(dsHdrDet.Tables(0).Rows(inti).Item("PrdID")), CStr(dsHdrDet.Tables(0).Rows(inti).Item("AcctID"))) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then

                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If


            Next inti
            '*** Returns a String array to the calling ASP pages
            StrRet(0) = CStr(IntResult)
            ' The caller gets back the screen data from ColnEntVar and dsDep together with any
            ' messages, not just the error list.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the screen XML and reads the event fields from the entity collection. The result flag
    ''' is decided below.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsreceive As New Data.DataSet
            Dim StrRet(2), strcallingresult(2) As String
            Dim objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
            Dim strerrmsg1 As String
            Dim ColnEntVar() As Collection
            Dim StrEvMnuId As String
            Dim strevusrid As String
            Dim strevlogdt As String
            Dim strevdatetime As String
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsreceive, StrErrMsg, ScrXmlSchema)
            Dim strLclMnuID As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strevusrid = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strevlogdt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strevdatetime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' strLang is a field, so this language also applies to later calls on the same
            ' instance.
            strLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' strcallingresult is a fresh local, so element 0 starts as Nothing here and this
            ' yields "-1".
            If strcallingresult(0) = "0" Then
                strcallingresult(0) = "0"
            Else
                strcallingresult(0) = "-1"
            End If
            strcallingresult(1) = objxml.FuncSetXMLString(ColnEntVar, dsreceive, StrErrMsg)
            Return strcallingresult
        Catch
            Throw
        End Try


    End Function


    ''' <summary>
    ''' Same parsing as FnKeyvaldtn. The returned flag comes from the local StrRet.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsreceive As New Data.DataSet
            Dim StrRet(2), strcallingresult(2) As String
            Dim objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
            Dim strerrmsg1 As String
            Dim ColnEntVar() As Collection
            Dim StrEvMnuId As String
            Dim strevusrid As String
            Dim strevlogdt As String
            Dim strevdatetime As String
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsreceive, StrErrMsg, ScrXmlSchema)
            Dim strLclMnuID As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strevusrid = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strevlogdt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strevdatetime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' StrRet here is a local that shadows the field of the same name. Its element 0 starts
            ' as Nothing, so this block is skipped and element 0 of the result becomes "-1".
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
                StrRet(1) = StrErrMsg
                StrRet(1) = objxml.FuncSetXMLString(ColnEntVar, dsreceive, StrErrMsg)
            End If
            If StrRet(0) = "0" Then
                strcallingresult(0) = "0"
            Else
                strcallingresult(0) = "-1"
            End If
            strcallingresult(1) = objxml.FuncSetXMLString(ColnEntVar, dsreceive, StrErrMsg)

            Return strcallingresult
        Catch
            Throw
        End Try

    End Function


    '===============================================================================================
    'Function Name     :   FnRecordValdtion
    'Function Purpose  :   To validate the business logic when the user clicks Save/add button
    '===============================================================================================
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, Me.XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' With no menu ID, a maturity date earlier than the business date (evBusnsDt) fails the
            ' record. An empty MatDt skips the check. For example, the day before the business
            ' date gives "0", while the business date itself gives "-1".
            If strMnuID = "" Then
                If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                    ' Convert.ToDateTime parses with the server's current culture, so MatDt must
                    ' be in a format that culture accepts or the call throws.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            ElseIf strMnuID = "DM14" Then
            End If
            '*** Returns a String array to the calling ASP pages
            StrRet(0) = CStr(IntResult)
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)

            Return StrRet
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the header/detail dataset keyed on BrID, PrdID and AcctID from the XML returned by
    ''' FnGenHdrDetails. It reads the dsDep field, so dsDep must already be filled from the current
    ''' screen XML.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim intHdrCount As Integer
            '***Branch ID and Department ID are the fields that is used to restrict Screen data based on Log IN branch
            '***Branch ID and Department ID fields constitutes the header level.All other fields will be referred as
            'The detail level
            '***Referred for both Header and Detail
            Dim strPKFields As String = "BrID,PrdID,AcctID"
            ' CInt throws if HdrCnt is missing or not numeric, which ends the call before the
            ' header is built.
            intHdrCount = CInt(dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt"))
            'Generate header-detail xml and return dataset
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strPKFields, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption() As String
        Get
            Return XMLCaption
        End Get
        Set(ByVal Value As String)
            XMLCaption = Value
        End Set
    End Property


End Class
End Namespace
