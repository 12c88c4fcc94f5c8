' Validates a customer's other-bank account record and its address grid, both received as XML
' messages, and reports a status with messages to the caller. Both validation functions first
' unpack the message with objXMLMsg.FuncGetXMLString, passing the schema held in ScrXmlSchema, so
' ScrXmlSchema and ScrXmlCaption should be assigned before either function is called. FnRecValdtn
' checks the branch id and the customer id through data-layer calls and appends localized
' VALIDATION messages to strerrmsg. FnRecordValidation sends the address grid to the data layer's
' asset check and turns any returned error rows into messages. Each function returns a three-slot
' array: slot 0 holds the status ("0" when a check failed) and slot 1 holds the message text.
Imports WELNONO.DAL_CustInfo.clsDAL_MonBenefit
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_SAM.DAL_SAMCommon
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Namespace BL_CustInfo
Public Class clsBl_MonBenefit
    Dim IntResult As Int32
    ''' <summary>
    ''' These are instance fields. FnRecValdtn resets StrRet and strretval ("-1") at the start of
    ''' each call and sets strretval to "0" when a check fails.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Microsoft.VisualBasic.Collection
    Dim ColnEntVar() As Microsoft.VisualBasic.Collection
    Dim objDAL As New WELNONO.DAL_CustInfo.clsDAL_MonBenefit
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str, CusId, Brid, retval As String
    Dim strretval As String = "-1"
    Dim intretval As Int32
    Dim StrMsgParam, strerrmsg1 As String
    Dim objdb As New WELNONO.DAL_CustInfo.clsDAL_MonBenefit
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        Try
            ' A new DataSet on each call keeps tables from an earlier message from mixing with
            ' this one.
            dsOM = New DataSet
            strretval = "-1"
            StrRet = New String(2) {}
            Dim objDalCommon As New DAL_SAMCommon
            ' The lookups below read Rows(0) of CUS_tCusMst, CUS_tOthBnkAcct and TBLCONTROL, so a
            ' message without those rows raises an exception, which the Catch block rethrows.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Dim evUsrBrwLang As String
            evUsrBrwLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            Brid = dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId")
            If dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID") <> "" Then
                Dim strMnuId, strOprBrID, TblName, PrimColName As String
                strMnuId = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strOprBrID = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrID")
                TblName = "CUS_tOthBnkAcct"
                PrimColName = "BrId"
                Dim blnValid As Boolean
                ' The branch is checked against the operator's branch and the menu id. A false
                ' result produces message V025, built from the BrId column caption and the
                ' resource text in the user's browser language.
                blnValid = objDalCommon.FnIsValidBrId(strunqid, Brid, strOprBrID, strMnuId)
                If Not blnValid Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblName, PrimColName)
                    strerrmsg1 = objthedll.FNReadResource("V025", evUsrBrwLang, "MSG")
                    Dim strmsg As String
                    strmsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strmsg)
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                ' These scratch fields are cleared so the customer-id check starts from empty
                ' values.
                TblName = ""
                PrimColName = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId") <> "" Then
                ' Any result other than "-1" counts as a failure and produces V002. That resource
                ' text is always read in en-US, not in the user's language.
                retval = objDAL.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strmsg As String
                    strmsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsg)
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If

            ' StrLclRet is an instance field, so its value carries over from earlier calls on the
            ' same object. VB converts the string to a number for this comparison.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If

            ' Status trace: if no check fails, strretval stays "-1", and with intretval -1 the
            ' status is "-1". Any failed check sets strretval to "0", so the status becomes "0".
            ' For example, if the BrID check fails and the CusId check passes, StrRet(0) is "0".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If

            Return StrRet

        Catch ex As Exception
            Dim msg As String
            msg = Err.Description
            ' The bare Throw rethrows the exception and keeps its original stack trace.
            Throw
        End Try
    End Function

    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()

        Try
            ' This local shadows the instance field, so this function does not touch the entity
            ' variables used by FnRecValdtn.
            Dim ColnEntVar() As Microsoft.VisualBasic.Collection
            Dim dsRecords As New DataSet
            Dim ResSet() As String = New String(2) {}
            Dim ChkResult() As String = New String(2) {}
            Dim ds As New DataSet
            Dim OErrors As New DataSet
            Dim row As Integer
            Dim xmlDS As String, xmlstr As String, colVal As String
            Dim strCntryMobCode As String

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsRecords, strerrmsg, _ScrXmlSchema)
            Dim evUsrBrwLang As String
            evUsrBrwLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            Dim TblNm As String = "SAM_tAddDetl"

            xmlstr = CStr(dsRecords.Tables("SAM_tAddDetl").Rows(0)("Address_GrdXml"))
            ds = objthedll.FnXMLToDS(xmlstr)
            ' After the DataSet round trip, this converts escaped entities back to raw markup
            ' before the XML is sent to FnChkAsset. It turns &lt; and &gt; into brackets,
            ' &amp;quot; into a quote, &amp;lt; into <, and an escaped > followed by CR LF into a
            ' plain >.
            xmlDS = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(ds), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
            ChkResult = objDAL.FnChkAsset(strunqid, xmlDS)
            ' A "1" in slot 0 means slot 1 holds XML error rows. Each row's ERRORNO, CTRL and
            ' VALUE become a localized message that is appended to strerrmsg.
            If ChkResult(0) = "1" Then
                OErrors = objthedll.FnXMLToDS(ChkResult(1))
                For row = 0 To OErrors.Tables(0).Rows.Count - 1
                    Dim errmsg As String = objXMLMsg.FnGetMsg(OErrors.Tables(0).Rows(row).Item("ERRORNO"), evUsrBrwLang, OErrors.Tables(0).Rows(row).Item("CTRL"), TblNm, _ScrXmlCaption)
                    errmsg = errmsg + " " + OErrors.Tables(0).Rows(row).Item("VALUE")

                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, OErrors.Tables(0).Rows(row).Item("ERRORNO"), "VALIDATION", errmsg)
                Next row
                ChkResult(0) = "0"
                ChkResult(1) = strerrmsg
            End If
            If ChkResult(0) = "0" Then
                ResSet(0) = "0"
            Else
                ResSet(0) = "-1"
            End If
            ResSet(1) = strerrmsg
            ' This overwrites the message assigned on the line above with the reply XML that
            ' FuncSetXMLString builds from the entity variables, the records and strerrmsg.
            ResSet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsRecords, strerrmsg)
            Return ResSet
        Catch Ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' This is the schema passed to FuncGetXMLString when it parses the incoming messages.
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
    ''' This caption XML supplies the field captions that are inserted into the validation messages.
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
