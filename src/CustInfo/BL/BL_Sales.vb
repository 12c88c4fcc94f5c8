Option Strict Off
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports Microsoft.VisualBasic
Imports WELNONOFRW
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.WELNONOGEN


Namespace CustInfo.BL
''' <summary>
''' Key field and record validation for sales screens. Each method returns StrRet(0) as "-1" (pass)
''' or "0" (fail), and StrRet(1) as the response XML with any messages appended.
''' </summary>
Public Class BL_Sales

    'Account Level Constants and Objects Declarations__________________

    Dim IntResult As Integer  'If the result of the function is 0 returns FALSE else TRUE
    'Mnu/Opr Related variables
    Dim strMnuID As String
    Dim strOPRTN As String
    Dim strBusnDt As String

    'Error Message  & Development Related Variables
    Dim StrErrMsg As String

    'Returning Parameters
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String

    'Dataset to store original message in function
    Dim dsHdrDet As DataSet

    'XML Schema to be passed for generating the XML
    Dim XMLSchema As String 'Holds the XML schema to be passed for XML generation

    'XML Message and in parsing and used in function
    Dim strBsnsXML As String
    ''' <summary>
    ''' Messages are always read in en-US, whatever the user's browser language in the message.
    ''' </summary>
    Dim strLang As String = "en-US"

    'Deposit
    Dim dsDep As DataSet

    'Variables for XMl Message
    '___________________________
    Dim colParam As Collection
    Dim ColnEntVar() As Collection

    Dim inti As Integer

    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New FRW.TTDeveloper.StrManip

    Dim objBsnscmp As New clsBusnsOprtnComp

    '___________________________

    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()

    Try
        ' IntResult and StrLclRet are fields, so they are reset here. Otherwise a "0" left by an
        ' earlier call would fail this one.
        IntResult = -1
        StrLclRet(0) = "-1"
        dsDep = New DataSet

        objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
        strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
        ' BOXML in TBLCONTROL carries the business XML from which the BrID, PrdID and AcctID
        ' header is built.
        strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")

        '//Dataset to retrieve header details from the XmlMessage
        dsHdrDet = New DataSet
        dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)

        Dim objSAMComm As DAL_SAMCommon
        Dim strBrAuthFlag As Boolean

        For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
            objSAMComm = New DAL_SAMCommon
            strBrAuthFlag = objSAMComm.FnIsValidBrId(strUniqueID, _
            dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID)
            If strBrAuthFlag = True Then
            Else
                'If the User is Not Authorised to access those Branch 
                'Eventhough the control enters into the function->
                'IntResult will be 0 ie Error
                IntResult = 0
                ' StrLclRet(0) is reset before each check below, so V009 and V015 report only
                ' their own checks.
                StrLclRet(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"))
            End If
            ' An empty product name is treated as an unknown product code.
            StrLclRet(0) = "-1"
            If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "" Then
                StrLclRet(0) = "0"
            End If
            If StrLclRet(0) <> "-1" Then
                IntResult = 0
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"))
            End If
            ' An empty result means the branch, product and account combination was not found,
            ' which gives V015.
            StrLclRet(0) = "-1"
            If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "" Then
                StrLclRet(0) = "0"
            End If
            If StrLclRet(0) <> "-1" Then
                IntResult = 0
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"))
            End If
        Next
        ' IntResult becomes "-1" or "0" when stored in the string array.
        StrRet(0) = IntResult
        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
        Return StrRet
    Catch ex As Exception
        Throw
    End Try
End Function

''' <summary>
''' Only when evMnuId is empty is a check made: a maturity date before the business date fails. For
''' DM14 nothing is checked, and no message text is appended in either case.
''' </summary>
Public Function FnRecordValdtion(ByVal strxml As String) As String()
    Try
        IntResult = -1
        StrLclRet(0) = "-1"
        dsDep = New DataSet

        objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
        strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
        strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

        If strMnuID = "" Then
            ' An empty MatDt skips the check. A MatDt equal to evBusnsDt passes, because only an
            ' earlier date fails. Convert.ToDateTime parses with the current culture.
            If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                    StrLclRet(0) = "0"
                End If
            End If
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

Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
    Try
        ' These column names must match the ones read from dsHdrDet in FnKeyFieldValdtion.
        Dim strExpHdr As String = "BrID,PrdID,AcctID"
        Dim hdrcnt As Integer
        hdrcnt = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")
        Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, _
         strBsnsXML, strExpHdr, strOprBrID))
    Catch ex As Exception
        Throw
    End Try
End Function

End Class
End Namespace
