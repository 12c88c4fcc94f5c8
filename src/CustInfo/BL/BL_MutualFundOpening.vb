' Validates the rows of a request and its maturity date, and returns a three-element array.
' Element 0 is "-1" if every check passed and "0" if any failed, and element 1 is the request
' serialised back to XML together with the accumulated messages. FnKeyFieldValdtion loads the
' request into dsDep, pulls the business XML from TBLCONTROL and uses FnBuildHdrXML to generate
' rows of branch, product and account to check. FnRecordValdtion loads its own request and
' compares MatDt with the business date. Because the working values are shared fields, each
' function resets IntResult, StrLclRet(0) and dsDep first.
Imports System.Data
Imports System.Data.SqlClient
Imports TTDataAccess.FRW
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports System.DateTime
Imports WELNONO.CustInfo.BL.clsBLBusnValidation
Namespace CustInfo.BL
Public Class BL_MutualFundOpening
    Private IntResult As Int32
    Private strMnuID, strOPRTN, strBusnDt As String
    Private StrRet(2), StrLclRet(2) As String
    Private StrErrMsg, XMLSchema, strBsnsXML As String
    ''' <summary>
    ''' Forced back to en-US at the start of FnKeyFieldValdtion, so resource messages there are
    ''' always read in that language.
    ''' </summary>
    Private strLang As String = "en-US"
    Private dsHdrDet, dsDep As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Dim inti As Integer
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private objBSyGen As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New TTDeveloper.StrManip
    Private objBsnscmp As New clsBusnsOprtnComp

    Property ScrXmlSchema() As String

        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set

    End Property
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            strLang = "en-US"
            IntResult = -1
            StrLclRet(0) = "-1"

            dsDep = New DataSet

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' BOXML comes from the first TBLCONTROL row, and an absent table or row raises an
            ' exception that is rethrown.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")
            dsHdrDet = New DataSet
            ' This must follow the parse above, because FnBuildHdrXML reads HdrCnt from dsDep.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' Each row is checked for branch, product and account, and messages build up in
            ' StrErrMsg. If three rows are checked and only the first has a rejected branch, the
            ' result is "0" with a single V012 message. An empty table leaves "-1".
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim objSAMCmn As New DAL_SAMCommon
                Dim blnIsValid As Boolean = objSAMCmn.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                Select Case blnIsValid

                    Case True

                    Case Else
                        IntResult = 0
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End Select
                ' The "0" from the branch case is discarded here, and only IntResult and the V012
                ' message record that failure.
                StrLclRet(0) = "-1"
                ' The product check fails when the name looked up for PrdID is empty, which adds
                ' V009.
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If

                StrLclRet(0) = "-1"
                ' The account check fails when the lookup on branch, product and account returns
                ' an empty string, which adds V015.
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If

            Next
            ' IntResult is stored as the string "-1" or "0".
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"

            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' A non-empty evMnuId skips the maturity check and leaves the result at "-1".
            If strMnuID = "" Then
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' The comparison uses the business date evBusnsDt. MatDt equal to it passes,
                    ' and the day before fails.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                ' On a failed date check only element 0 becomes "0", and no message is appended.
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            End If

            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function


    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            ' Lists the columns that FnGenHdrDetails produces for each row and that
            ' FnKeyFieldValdtion later reads.
            Dim StrFldName As String = "BrID,PrdID,AcctID"
            Dim intHdrCount As Integer
            intHdrCount = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, StrFldName, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
End Namespace
