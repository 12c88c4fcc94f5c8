' Validates account input from screen XML in two stages and returns a status, "-1" or "0", plus
' the rebuilt XML. FnKeyFieldValdtion loads dsDep, reads the menu ID, and has FnBuildHdrXML turn
' the business XML into header rows of branch, product and account. Each row then gets a branch
' check through the data layer that also weighs the operating branch and menu, followed by product
' and account lookups. FnRecordValdtion checks the maturity date against the business date when no
' menu ID is set. Status, messages and datasets are fields shared by both methods.
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONO.BL_CustInfo
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBS.THEMEPROCBSGEN

Namespace CustInfo.BL
Public Class BL_Cus_TaxDeduction
    Dim IntResult As Integer
    Dim strMnuID, strOPRTN, strBusnDt As String
    Dim StrRet(2), StrLclRet(2), StrErrMsg, XMLSchema, strBsnsXML, strLang As String
    Dim dsHdrDet, dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar As Collection()
    Dim inti As Integer
    Private objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New clsTHEMEPROCBSGEN
    Dim objBLVldn As New clsBLBusnValidation
    Private objTDll As New StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Public Sub New()
        ' Messages are always read in en-US, since nothing else in this class assigns strLang.
        strLang = "en-US"
    End Sub
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            ' A fresh dataset on each call keeps tables from an earlier call out of this call's
            ' header rows and returned XML.
            dsDep = New DataSet
            '--- Retrieve Data from XML into a dataset
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            '''Section for setting Common Entry Value
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")
            '--- Build the header information
            dsHdrDet = New DataSet
            ' FnBuildHdrXML reads TBLCONTROL from dsDep, so this call has to come after the
            ' parsing above.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                '   ''--- Check if the Header Branch ID field is a valid Borrower maintenance
                Dim objSAMCommon As New DAL_SAMCommon
                ' The branch is judged with the operating branch and menu ID as well; a False
                ' result sets the status to "0" and appends V012.
                Dim blnValResult As Boolean = objSAMCommon.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                If blnValResult = True Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If
                ' Resetting the flag here keeps the branch result from adding a product message,
                ' while IntResult stays "0" once any check has failed.
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If
                StrLclRet(0) = "-1"
                ' An account passes when the lookup on branch, product and account together
                ' returns a non-empty string; otherwise V015 is appended.
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If
            Next
            ' "-1" is returned only when every check on every row passed, or when there were no
            ' header rows at all.
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' With no menu ID, a maturity date before the business date sets the result to "0" without
    ''' appending a message. Menu DM14 adds no checks.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()

        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            ' Parses the record XML into a new dsDep and refreshes the entry variables, so the
            ' menu ID and business date come from this request.
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ''--- Start Validation check
            If strMnuID = "" Then
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' The date is parsed with the current culture and compared with the business
                    ' date evBusnsDt. For example, a MatDt of the day before it gives "0".
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If

                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If

            ElseIf strMnuID = "DM14" Then

            End If
            '''--- There is no Validation info from the XML file

            StrRet(0) = IntResult
            ' The rebuilt XML is returned with either status, carrying any messages and the parsed
            ' data back to the caller.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the header rows by having the business-operation component expand the business XML on
    ''' the keys BrID, PrdID and AcctID for the operating branch, then converting the returned XML
    ''' into a dataset.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strKeys As String = "BrID,PrdID,AcctID"
            ' HdrCnt is read with CInt from the first TBLCONTROL row of dsDep, so a missing or
            ' non-numeric value throws here and is rethrown.
            Dim intHdrCount As Integer = CInt(dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt"))
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strKeys, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
