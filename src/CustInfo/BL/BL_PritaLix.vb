Imports BSmain.DatAccess
Imports TTDataAccess

Imports THEMEPROCBS.THEMEPROCBSGEN

Imports THEMEPROCBS.BSmain.BLCommon


Namespace CustInfo.BL
''' <summary>
''' Key-field and record checks for the screen: element 0 is "-1" for pass and "0" for fail, and
''' element 1 is the rebuilt screen XML with messages.
''' </summary>
Public Class BL_PritaLix

#Region " Private variables for storing common values "
    Private IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String
    Private strBsnsXML As String
    ''' <summary>
    ''' No method here changes this, so all messages come back in en-US.
    ''' </summary>
    Private strLang As String = "en-US"
    Private dsHdrDet As DataSet
    Private dsDep As DataSet
    Private colParam As Collection
    ''' <summary>
    ''' Call state is kept in fields, so one instance must not serve concurrent calls.
    ''' </summary>
    Private ColnEntVar() As Collection

    Private inti As Integer
    Private objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objBSyGen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Private objBsnscmp As New clsBusnsOprtnComp

#End Region


    ''' <summary>
    ''' Must be set before validating, because it is the schema used to parse the incoming XML.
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
            ' Reset on every call so an earlier failure on this instance does not carry over.
            StrLclRet(0) = "-1"

            '***End Initialization
            dsDep = New DataSet

            '***Changes to be done for every screen
            '***Populate Collection and Dataset
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, Me.XMLSchema)
            '***You have to provide the mnu ID for getting the spl cases
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            'May 10, 2007:The DBAcessLayer component to be used in the screen validtor class needs to be 
            'Changed to the product specific component
            strBsnsXML = CStr(dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML"))
            '***Build Header XML from
            dsHdrDet = New DataSet
            ' The TBLCONTROL table must have a row with BOXML and a numeric HdrCnt, or this
            ' throws.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)

            '***Now process each row 
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                '***Now perform business validation
                '***Check whether the branch exists and that is not logically deleted
                Dim objSAMCommon As New DAL_SAMCommon
                Dim bResult As Boolean = objSAMCommon.FnIsValidBrId(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti).Item("BrID")), strOprBrID, strMnuID)
                If bResult = True Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    ' The V012 text is read in strLang and appended to the running message list
                    ' returned by FuncAppendMessage.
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
            ' The screen data is returned with the messages, so the caller can redisplay it.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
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
            ' With no menu ID, a MatDt before the business date (evBusnsDt) fails. For example, the
            ' day before it gives "0" and the business date gives "-1". An empty MatDt skips it.
            If strMnuID = "" Then
                If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                    ' The date is parsed with the server's current culture, so an unparsable MatDt
                    ' throws.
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
    ''' Reads dsDep, so FnKeyFieldValdtion must have filled it from the current XML first.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim intHdrCount As Integer
            '***Branch ID and Department ID are the fields that is used to restrict Screen data based on Log IN branch
            '***Branch ID and Department ID fields constitutes the header level.All other fields will be referred as
            'The detail level
            '***Referred for both Header and Detail
            Dim strPKFields As String = "BrID,PrdID,AcctID"
            intHdrCount = CInt(dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt"))
            'Generate header-detail xml and return dataset
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strPKFields, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
End Namespace
