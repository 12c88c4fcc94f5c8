' Validates a source-of-income record sent as an XML message and returns a two-part status.
' FnRecValdtn parses the message with the schema held in ScrXmlSchema and reads the operator
' branch, record branch and customer id. It then checks them through DAL_SAMCommon and
' DAL_SrcofIncome and folds the results into one status string. Validation messages are built from
' captions in ScrXmlCaption, so both properties must be set before the call.
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.DAL_CustInfo


Namespace BL_CustInfo
Public Class BL_SrcofIncome
    Dim IntResult As Integer
    ''' <summary>
    ''' Returned array: index 0 is the status ("-1", "1" or "0") and index 1 is the message text.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Private colParam As Collection
    Dim ColnEntVar() As Collection
    Private objDAL As New DAL_SrcofIncome
    Private objXMLMsg As New clsXMLMessage
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str, CusId, Brid, retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam, strerrmsg1 As String
    Dim objdb As New DataAccess
    Dim objthedll As New StrManip
    Dim objbnksysgen As New clsTHEMEPROCBSGEN

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            Dim blnBrId As Boolean
            Dim objSAMCommon As New DAL_SAMCommon
            Dim strOprBrId, strBrIDIPNo, BrwLang, MnuId As String
            Dim strMSGCd, strMSGCd1 As String
            ' These instance fields keep their values between calls, so the status and return
            ' array are reset here.
            strretval = "-1"
            StrRet = New String(2) {}
            dsOM = New DataSet
            ' Fills dsOM and ColnEntVar from XMLmsg, and the lines below read from both.
            Call objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            BrwLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            MnuId = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")

            ' Each read takes row 0 of a named table, so the message must carry all three tables
            ' with at least one row.
            strOprBrId = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrID")
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0)("BrID")
            CusId = dsOM.Tables("CUS_tSrcofIncome").Rows(0)("CusId")
            If dsOM.Tables("CUS_tCusMst").Rows(0)("BrID") <> "" Then

                Dim strTblNam, strCol As String
                strTblNam = "CUS_tSrcofIncome"
                strCol = "BrId"
                ' The branch check runs only when the record's BrID is not empty.
                blnBrId = objSAMCommon.FnIsValidBrId(strunqid, Brid, strOprBrId, MnuId)
                If blnBrId = False Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, strTblNam, strCol)
                    strerrmsg1 = objthedll.FNReadResource("V025", BrwLang, "MSG")
                    strMSGCd1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMSGCd1, "")
                    ' Setting strretval to "0" forces a final status of "0", whatever the field
                    ' check below returns.
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                strTblNam = ""
                strCol = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            ' Record Validation
            If dsOM.Tables("CUS_tSrcofIncome").Rows(0)("CusId") <> "" Then
                ' Any result other than "-1" counts as a customer-id failure and adds message
                ' V002.
                retval = objDAL.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tSrcofIncome", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strMSGCd = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMSGCd, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If
            ' Replaces StrLclRet with the DAL field check result. When that status is 1, its
            ' message overwrites StrRet(1).
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, CusId)
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' For example, no validation failure plus a field-check status of 1 gives "1". Both
            ' passing give "-1". Any validation failure gives "0".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else : StrRet(0) = "0"
            End If
            Return StrRet

        Catch ex As Exception
            Dim strError As String
            strError = Err.Description
            ' Rethrows the original exception unchanged.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Schema that FuncGetXMLString uses to parse the incoming message.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Caption source that FnReadCaption uses for message parameters.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
End Class
End Namespace
