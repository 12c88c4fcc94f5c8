' Validation for the dividend calculation screen. Each public method unpacks the XML message with
' FuncGetXMLString and returns a string array: element 0 is "0" when a check raised a message and
' "-1" otherwise, and element 1 is the rebuilt screen XML. FnKeyFieldValdtion expands the BOXML
' payload in TBLCONTROL into header rows through FnBuildHdrXML, then checks the branch, product
' and account of each row. FnKeyvaldtn runs the data-layer dividend check in add mode, and
' FnRecordValdtion compares a maturity date with the business date. State lives in instance
' fields: dsDep must be filled before FnBuildHdrXML reads it, and the language and the StrRet
' array carry over between calls on one instance.
Imports System.Data.SqlClient
Imports System.Math
Imports DAL_CUSTINFO
Imports WELNONO.WELNONOGEN
Imports WELNONO.SAM.DAL
Imports WELNONOFRW
Imports WELNONO.DAL_CustInfo
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper

Namespace INTACCTS.BL
Public Class ClsBL_DivCalc
    Private IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    ''' <summary>
    ''' Returned by reference from FnKeyFieldValdtion, FnRecordValdtion and the failing add-mode
    ''' path of FnKeyvaldtn, so a later call on the same instance rewrites an array a caller may
    ''' still hold.
    ''' </summary>
    Private StrRet(2) As String
    ''' <summary>
    ''' Scratch status for one check at a time, reset to "-1" before each test.
    ''' </summary>
    Private StrLclRet(2) As String
    ''' <summary>
    ''' Message buffer; strerrmsg in FnKeyvaldtn and FnChkExists names this same field, because VB
    ''' identifiers ignore case.
    ''' </summary>
    Private StrErrMsg As String
    ''' <summary>
    ''' Schema passed to FuncGetXMLString; the ScrXmlSchema property reads and writes this field.
    ''' </summary>
    Private XMLSchema As String
    Private strBsnsXML As String
    Dim _ScrXmlCaption As String
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Starts as en-US. FnKeyvaldtn and FnChkExists overwrite it with the caller's evUsrBrwLang,
    ''' which FnKeyFieldValdtion then uses for its message texts.
    ''' </summary>
    Private strLang As String = "en-US"

    Private dsHdrDet As DataSet
    ''' <summary>
    ''' Screen DataSet of the latest FnKeyFieldValdtion or FnRecordValdtion call; FnBuildHdrXML
    ''' reads TBLCONTROL from it.
    ''' </summary>
    Private dsDep As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private inti As Integer
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private objBsnscmp As New clsBusnsOprtnComp
    Private objDAL As New WELNONO.DAL_CustInfo.ClsDal_DivCalc
    Private objWELNONOGEN As WELNONOGEN.clsWELNONOGEN = New clsWELNONOGEN
    ''' <summary>
    ''' Checks every header row built from the BOXML payload and reports all failures together,
    ''' without stopping at the first.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            Dim ObjCommon As DAL_SAMCommon
            Dim blnRes As Boolean
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' TBLCONTROL must have a first row with BOXML, and dsDep has to be set before
            ' FnBuildHdrXML runs, because that method reads it.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' Example: with two rows, where the second has a product id whose name lookup is
            ' empty, the loop appends V009 once, IntResult becomes 0 and the status is "0". The
            ' three checks are independent, so one row can add V012, V009 and V015.
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                ObjCommon = New DAL_SAMCommon
                blnRes = ObjCommon.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID)
                '@Branch Validation
                If blnRes = True Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If
                '@Product Validation 
                StrLclRet(0) = "-1"
                ' An empty product name from the lookup is treated as a failed product check.
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If
                '@Account Validation 
                StrLclRet(0) = "-1"
                ' An empty result for the branch, product and account combination is treated as a
                ' failed account check.
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If
                '@verifying till last Row
            Next
            ' Converting the integer gives "0" when any check failed and "-1" otherwise.
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
	
	 ''' <summary>
	 ''' In add mode (N), validates Fromyear and OptionType through FuncCus_sValidDivCalc; other
	 ''' modes return status "-1" with the rebuilt XML.
	 ''' </summary>
	 Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim ColnEntVar() As Collection
        Dim dsxmlval As DataSet
        Dim errmsg As String
        Dim objxml As FRW.TTXMLMessage.clsXMLMessage
        Dim strScreen, strcrtdby, strcrtddt, strEvDateTime As String
        Dim ObjPrimaryKey As DAL_SAMCommon

        Dim structrlval, strRetArr(), strVldRet() As String
        Dim mode, strpvalue, Brid, Typid, AcctType, BkAcctType, Yr, Mnth As String

        Dim checksumval, structrlrp15val, pkval, retval As String
        Dim bankcode, bAcntno As String
        Dim CusId As String


        Try
            dsxmlval = New DataSet
            strVldRet = New String(2) {}
            strRetArr = New String(2) {}
            objxml = New FRW.TTXMLMessage.clsXMLMessage
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxmlval, strerrmsg, ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strEvDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            If mode = "N" Then
                Dim expdt As DataSet
                expdt = New DataSet
                'tag_Add_Checkpmry
                strVldRet = objDAL.FuncCus_sValidDivCalc(struniqueid, dsxmlval.Tables(0).Rows(0).Item("Fromyear"), dsxmlval.Tables(0).Rows(0).Item("OptionType"))
                If strVldRet(0) = "0" Then
                    StrRet(0) = "0"
                    ' The DAL message text is used as the base, and V023, read for en-US, is
                    ' appended after it.
                    strerrmsg = strVldRet(1)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "Process", objTDll.FNReadResource("V023", "en-US", "MSG"), "")
                    StrRet(1) = objxml.FuncSetXMLString(ColnEntVar, dsxmlval, strerrmsg)
                    ' This path returns the StrRet field, not strRetArr, so it shares the array
                    ' that FnKeyFieldValdtion and FnRecordValdtion fill.
                    Return StrRet
                Else
                    StrRet(0) = "-1"
                End If
            End If

            ' For modes other than N, strVldRet is still the freshly allocated array, so the status
            ' is "-1".
            If strVldRet(0) = "0" Then
                strRetArr(0) = "0"
            Else
                strRetArr(0) = "-1"
            End If
            strRetArr(1) = objxml.FuncSetXMLString(ColnEntVar, dsxmlval, strerrmsg) 'xml from ds.. needs to be given back to the xml
            Return strRetArr 'returned to ajax.. consolidated error message will be returned. Errorno in the first pos..
        Catch ex As Exception
            Throw
        End Try
    End Function
    'checkmodes
  
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()

        Dim dsXML As New DataSet
        Dim ColnEntVar() As Collection
        Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
        Dim strcrtdby, strcrtddt, strEvDateTime As String
        Dim strretarr(2), strocrval() As String
        Try

            dsXML = New DataSet
            strocrval = New String(2) {}
            strretarr = New String(2) {}
            objxml = New FRW.TTXMLMessage.clsXMLMessage
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsXML, strerrmsg, ScrXmlSchema)
            Dim strscreenid As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strEvDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' Overwrites the shared strLang, which FnKeyFieldValdtion later uses for its message
            ' texts.
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' strocrval is freshly allocated, so element 0 is Nothing and does not equal "0"; the
            ' result is status "-1" with the rebuilt screen XML.
            If strocrval(0) = "0" Then
                strocrval(0) = "0"
                strocrval(1) = strerrmsg
                strocrval(1) = objxml.FuncSetXMLString(ColnEntVar, dsXML, strerrmsg)
            End If

            If strocrval(0) = "0" Then
                strretarr(0) = "0"
            Else
                strretarr(0) = "-1"
            End If
            strretarr(1) = objxml.FuncSetXMLString(ColnEntVar, dsXML, strerrmsg) 'xml from ds.. needs to be given back to the xml


            Return strretarr 'returned to ajax.. consolidated error message will be returned. Errorno in the first pos..

        Catch ex As Exception
            Throw
        End Try

    End Function
	
	 ''' <summary>
	 ''' Needs only the message: when evMnuId is empty, it compares MatDt in the first table with
	 ''' evBusnsDt; for other menu ids the status stays "-1".
	 ''' </summary>
	 Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If (strMnuID = "") Then
                '@Date Validation

                If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                    ' Compares against the business date evBusnsDt. A date equal to it passes
                    ' and the day before fails. Convert.ToDateTime uses the current culture, and
                    ' text it cannot parse throws to the caller.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                ' A MatDt before the business date sets IntResult to 0, so StrRet(0) becomes "0".
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            ElseIf (strMnuID = "DM14") Then
            End If
            '@ERROR PART OF CONSOLIDATED ERRORS Ends
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

  
    ''' <summary>
    ''' Asks FnGenHdrDetails for the BrID, PrdID and AcctID of each header in the BOXML payload and
    ''' returns them as a DataSet whose first table the caller loops over.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Dim strOprHdrCdFlds As String
        Dim intOprHdrCnt As Integer
        Dim tmpXMLStr As String
        Try
            strOprHdrCdFlds = "BrID,PrdID,AcctID"
            ' Requires HdrCnt in TBLCONTROL of dsDep, so FnKeyFieldValdtion must have loaded dsDep
            ' first; a missing column throws.
            intOprHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")
            tmpXMLStr = objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strOprHdrCdFlds, strOprBrID, "", "", "")
            Return objTDll.FnXMLToDS(tmpXMLStr, "")
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by XMLSchema, which FnKeyFieldValdtion and FnRecordValdtion pass straight to
    ''' FuncGetXMLString.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property

End Class
End Namespace
