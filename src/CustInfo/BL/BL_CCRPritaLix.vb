' Validates the branch, product and account rows carried in a request's business XML, and checks a
' maturity date against the business date. FnKeyFieldValdtion parses the request into dsDep and
' has FnBuildHdrXML turn the BOXML field into one row per BrID, PrdID and AcctID. It then appends
' a V012, V009 or V015 message for each failing row. Both public methods report through the shared
' StrRet array: slot 0 is "-1" when every check passes and "0" when any fails, and slot 1 is the
' response XML rebuilt with the accumulated messages.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONO.WELNONOGEN.clsWELNONOGEN

Namespace CustInfo.BL
    Public Class BL_CCRPritaLix

        Private IntResult As Integer
        Private strMnuID As String
        Private strOPRTN As String
        Private strBusnDt As String

        Private StrRet() As String = New String(2) {}
        Private StrLclRet() As String = New String(2) {}
        Private StrErrMsg As String
        Private XMLSchema As String
        Private strBsnsXML As String
        ''' <summary>
        ''' Fixed language for every message text read from resources.
        ''' </summary>
        Dim strLang As String = "en-US"
        Private dsHdrDet As DataSet
        Private dsDep As DataSet

        Private colParam As Collection
        Private ColnEntVar() As Collection
        Private inti As Integer

        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Private objBLVldn As New clsBLBusnValidation
        Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objBsnscmp As New clsBusnsOprtnComp

        ' *** Related Properties... Variables... Functions

        Property ScrXmlSchema() As String
            Get
                Return XMLSchema
            End Get
            Set(ByVal Value As String)
                XMLSchema = Value
            End Set
        End Property

        Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, _
                                            ByVal strOprBrID As String) As String()
            Try
                ' IntResult starts at -1 and only ever moves to 0, so one failing check in any row
                ' marks the whole request.
                IntResult = -1
                StrLclRet(0) = "-1"

                ' Set Datasets 
                dsDep = New DataSet
                objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' BOXML from the first TBLCONTROL row is the business XML that is expanded into
                ' header rows below.
                strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")

                'Business XML to be Formatted
                dsHdrDet = New DataSet
                dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)

                ' With no header rows the loop is skipped and the status stays "-1". Example: two
                ' rows where only the second has an unknown product give IntResult 0 and a single
                ' V009 in StrErrMsg.
                For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1

                    ' Current Branch Must be Authorized Branch or Subsidiary of Authorized Branch
                    Dim Objsam As New DAL_SAMCommon
                    Dim blnRes As Boolean
                    blnRes = Objsam.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID)
                    If blnRes = False Then
                        IntResult = 0
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                    End If
                    ' Check whether Product is exists in IC00_PRD_MSTR
                    StrLclRet(0) = "-1"
                    ' An empty product name from the lookup is taken as the product not existing.
                    If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "" Then
                        StrLclRet(0) = "0"
                    End If
                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                    End If

                    ' Check whether Account is exists in DEP_ACC
                    StrLclRet(0) = "-1"
                    ' An empty result from the account lookup for this branch, product and account
                    ' is taken as the account not existing.
                    If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "" Then
                        StrLclRet(0) = "0"
                    End If
                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                    End If

                Next
                StrRet(0) = IntResult
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)

                Return StrRet
            Catch ex As Exception
                Throw
            End Try
        End Function

        ' *** Indiviual Record Validations
        Public Function FnRecordValdtion(ByVal strxml As String) As String()
            Try
                IntResult = -1
                ' Resetting the shared flag keeps a "0" left by an earlier call from failing this
                ' record.
                StrLclRet(0) = "-1"
                ' Set Datasets 
                dsDep = New DataSet
                objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

                ' Validations -- Field Specific .....
                If strMnuID = "" Then
                    ' The date check runs only when the menu id is empty; DM14 and any other id
                    ' leave the status at "-1". A maturity date one day before the business date
                    ' sets the flag to "0", while an equal date passes. An unparseable date throws
                    ' FormatException, which is rethrown.
                    If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                        ' Maturity Date must not be before the business date
                        If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                            StrLclRet(0) = "0"
                        End If
                    End If
                    ' No message is appended for this failure, so only the status reports it.
                    If StrLclRet(0) = "0" Then
                        IntResult = 0
                    End If
                ElseIf strMnuID = "DM14" Then

                End If

                StrRet(0) = IntResult

                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
                Return StrRet
            Catch ex As Exception
                Throw
            End Try

        End Function


        ' ** Build Header XML
        Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
            Try
                Dim StrHdrDtls As String = "BrID,PrdID,AcctID"
                Dim inthdrcnt As Integer
                ' Reads TBLCONTROL from dsDep, so FnKeyFieldValdtion must have filled dsDep first.
                inthdrcnt = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")

                ' FnGenHdrDetails is asked for the BrID, PrdID and AcctID fields. Its XML output
                ' is loaded into a DataSet whose first table the caller loops over.
                Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, StrHdrDtls, strOprBrID, "", "", ""), "")
            Catch ex As Exception
                Throw
            End Try
        End Function

    End Class
End Namespace
