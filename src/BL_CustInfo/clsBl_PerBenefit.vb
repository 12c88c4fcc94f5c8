' Checks a customer record taken from screen XML and returns a status code with the accumulated
' validation message XML. FnRecValdtn parses the XML into dsOM and ColnEntVar. It checks the
' branch id through DAL_SAMCommon and the customer id through clsDAL_PerBenefit, and appends a
' V025 or V002 message for each failure. FnRecordValidation instead sends unescaped address grid
' XML to FnChkAsset and turns each returned error row into a message. Both methods read
' ScrXmlSchema while parsing and ScrXmlCaption for captions, so set both properties before either
' call.
Imports System.data
Imports System.data.sqlclient
Imports System.io
Imports THEMEPROCBSFRW
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTXMLMessage

Namespace BL_CustInfo
''' <summary>
''' Validates a customer record's branch and customer id from screen XML and collects validation
''' messages. Status and message fields live on the instance; FnRecValdtn resets the status and
''' result array at the start of each call.
''' </summary>
Public Class clsBl_PerBenefit
    Dim IntResult As Integer
    Dim StrRet(2) As String
    ''' <summary>
    ''' FnRecValdtn does not reallocate this array, unlike StrRet, so values written in one call
    ''' remain for later calls on the same instance.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim dsOM As System.Data.DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New clsDAL_PerBenefit
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' Stays "-1" until a check fails and sets it to "0"; FnRecValdtn restores "-1" at the start of
    ''' each call.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim objdb As New DAL_CustInfo.clsDAL_MonBenefit
    Dim objthedll As New FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New System.Data.DataSet
            strretval = "-1"
            StrRet = New String(2) {}
            Dim ObjBrchCom As New DAL_SAMCommon
            ' Fills ColnEntVar, dsOM and strerrmsg using ScrXmlSchema; every later table and
            ' entity-variable lookup depends on this call.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)

            Dim Lang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Rows(0) throws if the table is absent or empty. The Catch below rethrows it.
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0)("BrID")
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId")

            'Branch Validation
            If dsOM.Tables("CUS_tCusMst").Rows(0)("BrID") <> "" Then
                Dim objsamco As New DAL_SAMCommon
                Dim strMnUID As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim strOprBrId As String = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrID")
                Dim strIsValid As String
                Dim StrTable As String = "CUS_tOthBnkAcct"
                Dim StrClmn As String = "BrId"
                ' Validity is judged against the operating branch from the first TBLCONTROL row
                ' and the menu id from the entity variables, so TBLCONTROL needs a row whenever
                ' BrID is non-empty.
                strIsValid = objsamco.FnIsValidBrId(strunqid, Brid, strOprBrId, strMnUID)
                If (strIsValid = False) Then
                    ' The CUS_tOthBnkAcct.BrId caption is filled into the V025 text, read in the
                    ' user's language, before the text is appended to strerrmsg.
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, StrTable, StrClmn)
                    strerrmsg1 = objthedll.FNReadResource("V025", Lang, "MSG")
                    str = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", str, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                StrTable = ""
                StrClmn = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId") <> "" Then
                ' Only a result of exactly "-1" passes; any other value adds the V002 message.
                retval = objDAL.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    ' This message text is read in en-US rather than in Lang.
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    str = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", str, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If

            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If

            ' Traced: with both checks passing, strretval stays "-1" and intretval is -1 unless
            ' StrLclRet(0) holds 1, so the status is "-1". A failed branch or customer id check
            ' sets strretval to "0", which falls to the last branch and returns "0".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            ' StrRet(1) holds the message XML only when a check failed; StrRet(2) is never set.
            Return StrRet
        Catch ex As Exception
            Dim loc As String = Err.Description
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Validates the address grid from the first SAM_tAddDetl row. The grid XML is loaded into a
    ''' DataSet, serialised, unescaped and sent to FnChkAsset, which answers with a status and, on
    ''' "1", an XML list of errors.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Try
            Dim objdeve As New FRW.TTDeveloper.StrManip
            Dim dsad As New System.Data.DataSet
            Dim ds As New System.Data.DataSet 'Namespace: System.Data
            Dim ndx As Integer
            Dim strval As String
            Dim i As Integer
            Dim j As Integer
            Dim strfrmnm As String
            Dim Lang As String

            Dim ColnEntVar() As Collection
            ' A local ColnEntVar and DataSet are used here, so the instance dsOM is left
            ' untouched.
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, ScrXmlSchema)
            Dim StrRetval(2) As String
            Dim strrec(2) As String
            Dim dsaddr As New DataSet : dsaddr = New DataSet
            Dim dsErrors As New DataSet : dsErrors = New DataSet

            Lang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim TblName As String = "SAM_tAddDetl"
            Dim strGrid As String = ds.Tables("SAM_tAddDetl").Rows(0)("Address_GrdXml")
            dsaddr = objdeve.FnXMLToDS(strGrid, "")
            Dim addressXML As String
            ' Unescapes single-encoded entities first, then double-encoded ones. For example,
            ' "&lt;Row&gt;" becomes "<Row>", and "&amp;gt;" followed by encoded CR LF collapses to
            ' a single ">".
            addressXML = Replace(Replace(Replace(Replace(Replace(objdeve.FnDSToXML(dsaddr), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
            strrec = objDAL.FnChkAsset(strunqid, addressXML)
            If strrec(0) = "1" Then
                dsErrors = objdeve.FnXMLToDS(strrec(1), "")
                ' For each error row, ERRORNO picks the message text in Lang and CTRL picks the
                ' caption. VALUE is then appended after a space.
                For j = 0 To dsErrors.Tables(0).Rows.Count - 1
                    str = objXMLMsg.FnGetMsg(dsErrors.Tables(0).Rows(j)("ERRORNO"), Lang, dsErrors.Tables(0).Rows(j)("CTRL"), TblName, ScrXmlCaption)
                    str = str & " " & dsErrors.Tables(0).Rows(j)("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dsErrors.Tables(0).Rows(j)("ERRORNO"), "VALIDATION", str, "")
                Next
                ' Rewriting the status to "0" makes the check below report failure. For example, a
                ' reply of "1" with two error rows appends two messages and returns "0", and a
                ' reply of "-1" returns "-1".
                strrec(0) = "0"
                strrec(1) = strerrmsg
            End If
            'End Validation
            If strrec(0) = "0" Then
                StrRetval(0) = "0"
            Else
                StrRetval(0) = "-1"
            End If

            StrRetval(1) = strerrmsg
            ' The caller receives this XML, rebuilt from the entity variables, the DataSet and the
            ' messages, in place of the plain message above.
            StrRetval(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return StrRetval
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Schema value passed to FuncGetXMLString by both validation methods.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' Source used to look up column captions for messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
End Class


End Namespace
