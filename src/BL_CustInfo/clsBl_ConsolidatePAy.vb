' Runs two kinds of record checks on a screen request and reports each as a status/message array.
' FnRecValdtn parses the request into dsOM. It then checks the branch id through
' DAL_SAMCommon.FnIsValidBrId and the customer id through clsDAL_MonBenefit.FnCusIdchk, appending
' a VALIDATION message for each failure. FnRecordValidation sends an address grid embedded in
' SAM_tAddDetl to FnChkAsset and turns each returned problem row into a message. Both methods use
' the strerrmsg buffer and the ScrXmlSchema and ScrXmlCaption properties, which supply the parse
' schema and the captions that fill message parameters.
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.TTXMLMessage


Namespace BL_CustInfo
''' <summary>
''' Record checks for the consolidated pay screen. The result arrays, strretval and the message
''' buffer are instance fields; FnRecValdtn resets StrRet and strretval at the start of each call.
''' </summary>
Public Class clsBl_ConsolidatePAy
    Dim IntResult As Integer
    Dim StrRet(2) As String
    ''' <summary>
    ''' Not reset by FnRecValdtn, so a "0" left in slot 0 by one call is still there in the next
    ''' call on the same instance.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    ''' <summary>
    ''' Filled by FnRecValdtn; FnRecordValidation declares its own local of this name.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Neither method clears this buffer, so each new message is appended to whatever earlier calls
    ''' left.
    ''' </summary>
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
    Dim CusId As String
    Dim Brid As String
    ''' <summary>
    ''' strretval is reset to "-1" at the start of each FnRecValdtn call and set to "0" when a
    ''' check fails.
    ''' </summary>
    Dim retval As String, strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' Supplies both FnCusIdchk and FnChkAsset.
    ''' </summary>
    Dim objdb As New DAL_CustInfo.clsDAL_MonBenefit
    Dim objthedll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN


    ''' <summary>
    ''' Slot 0 ends as "0" when either check fails and "-1" when both pass (or "1" if StrLclRet(0)
    ''' reads as 1). Slot 1 is filled from the message buffer when a check fails.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet()
            strretval = "-1"
            StrRet = New String(2) {}
            Dim ObjSam As New DAL_SAMCommon
            ' Parses into the fields ColnEntVar and dsOM, so ScrXmlSchema must already be set.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Dim lang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' These reads throw if a table is absent or empty. The Catch below rethrows the
            ' error.
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId")
            ' The branch check runs only for a non-empty BrID. It validates against the operating
            ' branch in TBLCONTROL row 0 and the request's menu id.
            If dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID") <> "" Then
                Dim MnuId As String
                Dim OprBrId As String
                MnuId = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                OprBrId = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrID")
                Dim TblNm As String = "CUS_tOthBnkAcct"
                Dim ColNm As String = "BrId"
                Dim isBrvalid As Boolean = ObjSam.FnIsValidBrId(strunqid, Brid, OprBrId, MnuId)
                If isBrvalid = False Then
                    ' The caption of CUS_tOthBnkAcct.BrId fills the parameter of the V025 text,
                    ' which is read in the request's language.
                    StrMsgParam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, TblNm, ColNm)
                    strerrmsg1 = objthedll.FNReadResource("V025", lang, "MSG")
                    Dim strValmsg As String = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strValmsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                TblNm = ""
                ColNm = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If
            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId") <> "" Then
                retval = objdb.FnCusIdchk(strunqid, CusId)
                ' Not binds looser than =, so any result other than "-1" from FnCusIdchk counts as
                ' a failure; V002 is then read in en-US.
                If Not retval = "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strValmsg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strValmsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If
            ' The string slot is compared with an Integer, so VB converts it to a number; only a
            ' value that reads as 1 takes this branch.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = -1
            End If
            ' Example: both checks pass, so strretval stays "-1" and intretval is -1, giving "-1".
            ' A failed check sets strretval to "0", which gives "0" whatever intretval is; "1"
            ' needs intretval 1 and no failure.
            If intretval = -1 And strretval = "-1" Then
                StrRet(0) = "-1"
            Else
                If intretval = 1 And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If
            End If
            Return StrRet
        Catch ex As Exception
            Dim strerrmsg2 As String = Err.Description
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Locals here shadow the class fields StrRet, StrLclRet and ColnEntVar, so this method leaves
    ''' them alone; strerrmsg is still the shared field.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dsxml As New DataSet
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            Dim dsAddGrd, dsreturn As New DataSet
            Dim intRow As Integer
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)
            Dim lang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim TblNm As String = "SAM_tAddDetl"
            ' Address_GrdXml holds a nested XML document as text; this read throws if SAM_tAddDetl
            ' is absent or empty.
            Dim strAddGrdXml As String = dsxml.Tables("SAM_tAddDetl").Rows(0).Item("Address_GrdXml")
            dsAddGrd = objthedll.FnXMLToDS(strAddGrdXml, "")
            ' Round-trips the grid through a DataSet and serializes it, then undoes entity
            ' escaping. Single-escaped &lt; and &gt; are replaced first, then double-escaped
            ' quotes and brackets; an escaped > followed by an escaped CR LF collapses to a plain
            ' >.
            Dim strAddXml As String = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(dsAddGrd), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
            StrLclRet = objdb.FnChkAsset(strunqid, strAddXml)
            ' A "1" from FnChkAsset means slot 1 holds rows with ERRORNO, CTRL and VALUE columns.
            If StrLclRet(0) = "1" Then
                dsreturn = objthedll.FnXMLToDS(StrLclRet(1), "")
                For intRow = 0 To dsreturn.Tables(0).Rows.Count - 1
                    ' Builds the text from the error number, the language, the control name and
                    ' the SAM_tAddDetl captions, then appends the row's VALUE after a space.
                    Dim strmsg As String = objXMLMsg.FnGetMsg(dsreturn.Tables(0).Rows(intRow).Item("ERRORNO"), lang, dsreturn.Tables(0).Rows(intRow).Item("CTRL"), TblNm, Me._ScrXmlCaption)
                    strmsg = strmsg + " " + dsreturn.Tables(0).Rows(intRow).Item("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dsreturn.Tables(0).Rows(intRow).Item("ERRORNO"), "VALIDATION", strmsg, "")
                Next
                StrLclRet(0) = "0"
                StrLclRet(1) = strerrmsg
            End If
            ' When there are no problem rows, the DAL's own slot 0 decides the result: "0" stays a
            ' failure and any other value becomes "-1".
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = strerrmsg
            ' The rebuilt request XML, carrying the accumulated messages, replaces the plain
            ' buffer assigned just above.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "Properties"
    ''' <summary>
    ''' Both methods use this value as the parse schema for FuncGetXMLString.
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
    ''' Caption XML that FnReadCaption and FnGetMsg use to name the failing column in messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
#End Region

End Class
End Namespace
