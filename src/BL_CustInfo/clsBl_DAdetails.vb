' Validates other-bank account and address-detail submissions, each method parsing the request XML
' against ScrXmlSchema into entity variables and a DataSet before calling data-layer checks.
' FnRecValdtn checks the branch through DAL_SAMCommon and the customer through clsDAL_MonBenefit,
' turning each failure into a message captioned from ScrXmlCaption. FnRecordValidation sends the
' decoded address grid to the asset check and converts each returned error row into a message.
' Messages pile up in the shared strerrmsg field, and element 0 of the returned array is "0" once
' any message was raised.
Imports System
Imports System.Data
Imports THEMEPROCBSFRW
Imports THEMEPROCBS.DAL_CustInfo
Imports WELNONO.BL_CustInfo

Namespace BL_CustInfo
''' <summary>
''' Checks branch and customer entries on other-bank account details, and the rows of the address
''' grid. The message text and result arrays are instance fields; FnRecValdtn resets its status and
''' result array at the start of each call.
''' </summary>
Public Class clsBl_DAdetails

    Dim IntResult As Integer
    ''' <summary>
    ''' Result and local-result arrays live on the instance; FnRecValdtn replaces StrRet on each
    ''' call but leaves StrLclRet holding whatever an earlier call set.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String

    Dim str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' Starts at "-1" and drops to "0" when a check in FnRecValdtn fails; that method resets it at
    ''' entry.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    ''' <summary>
    ''' clsDAL_MonBenefit runs the customer and asset checks; StrManip converts between XML and
    ''' DataSets and reads message resources.
    ''' </summary>
    Dim objdb As New clsDAL_MonBenefit
    Dim objthedll As New FRW.TTDeveloper.StrManip()
    Dim objbnksysgen As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN()

    ''' <summary>
    ''' Runs the branch check, then the customer check, and folds both outcomes into element 0,
    ''' which becomes "0" when either check failed.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            strretval = "-1"
            StrRet = New String(2) {}
            Dim CmDal As New DAL_SAMCommon

            Dim Ret As Boolean
            Dim OprBrId As String
            Dim TblName As String
            Dim screenid As String
            Dim fldName As String
            Dim strBrMsg As String
            Dim strLang As String

            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            strLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' Both tables need at least one row. Otherwise the exception reaches the caller.
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0)("BrID")
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId")


            ' An empty BrID skips the branch check; the operating branch for the check comes from
            ' the first TBLCONTROL row.
            If dsOM.Tables("CUS_tCusMst").Rows(0)("BrID") <> "" Then
                screenid = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                OprBrId = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrID")
                TblName = "CUS_tOthBnkAcct"
                fldName = "BrId"

                ' A False result raises V025, with the caption of CUS_tOthBnkAcct.BrId filled into
                ' the resource text in the user's language.
                Ret = CmDal.FnIsValidBrId(strunqid, Brid, OprBrId, screenid)

                If Ret = False Then
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblName, fldName)
                    strerrmsg1 = objthedll.FNReadResource("V025", strLang, "MSG")
                    strBrMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strBrMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If

                ' Clears the shared message parts so the customer check starts from blank values.
                TblName = ""
                fldName = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            ' Any result other than "-1" from FnCusIdchk raises V002; for example, "0" and "1"
            ' both produce the message, whose text is read for en-US.
            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId") <> "" Then
                retval = objdb.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strCusMsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strCusMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If
            ' The string element is compared with the number 1, so VB converts it before
            ' comparing.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = -1
            End If
            ' Worked cases: with no failure, strretval stays "-1" and, with intretval -1, the
            ' status is "-1"; a failed branch check sets strretval to "0", so the final branch
            ' gives "0".
            If (intretval = -1) And (strretval = "-1") Then
                StrRet(0) = "-1"
            ElseIf (intretval = 1) And (strretval = "-1") Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Dim str As String = Err.Description
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads the address grid XML from the first SAM_tAddDetl row and turns the rows the asset check
    ''' rejects into validation messages.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dsAddrDtls, dsAddGrdImage, dsAddErrors As New DataSet

            Dim strNewImage, strOldImage As String
            Dim i As Integer
            Dim strscreen, strcrtdby, strcrtddt, strerrcd, strlang, strmsg As String
            Dim aryXMLStr(2), StrRet(2) As String
            Dim strKey As String

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsAddrDtls, strerrmsg, _ScrXmlSchema)
            strlang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            Dim strTblName As String = "SAM_tAddDetl"
            strOldImage = dsAddrDtls.Tables("SAM_tAddDetl").Rows(0)("Address_GrdXml")
            dsAddGrdImage = objthedll.FnXMLToDS(strOldImage, "")
            ' The nested calls run innermost first. For example, "&amp;quot;" becomes a double
            ' quote, and "&amp;gt;&amp;#xD;&amp;#xA;" collapses to a single ">", which drops the
            ' CR LF.
            strNewImage = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(dsAddGrdImage), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
            ' An answer of "1" carries error XML in element 1, which the loop below turns into
            ' messages.
            aryXMLStr = objdb.FnChkAsset(strunqid, strNewImage)
            If aryXMLStr(0) = "1" Then
                dsAddErrors = objthedll.FnXMLToDS(aryXMLStr(1), "")

                ' Each error row gives one message: the text for ERRORNO and CTRL, then a space,
                ' then VALUE.
                For i = 0 To dsAddErrors.Tables(0).Rows.Count - 1
                    strmsg = objXMLMsg.FnGetMsg(dsAddErrors.Tables(0).Rows(i)("ERRORNO"), strlang, dsAddErrors.Tables(0).Rows(i)("CTRL"), strTblName, _ScrXmlCaption)
                    strmsg = strmsg + " " + dsAddErrors.Tables(0).Rows(i)("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dsAddErrors.Tables(0).Rows(i)("ERRORNO"), "VALIDATION", strmsg, "")
                Next
                ' Marks the result as failed so the status below becomes "0", even when the error
                ' table has no rows.
                aryXMLStr(0) = "0"
                aryXMLStr(1) = strerrmsg

            End If

            If aryXMLStr(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"

            End If
            StrRet(1) = strerrmsg
            ' Element 1 ends up holding the response XML rebuilt from the parsed request and all
            ' messages, not the bare message text.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsAddrDtls, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Must be set before either method parses XML.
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
    ''' Caption XML used to put field captions into the V025, V002 and asset-check messages.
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
