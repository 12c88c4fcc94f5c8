' Validates customer records: the other-bank-account row and the address grid details. FnRecValdtn
' reads the branch from CUS_tCusMst and the customer ID from CUS_tOthBnkAcct. It checks the branch
' against the operating branch and the customer ID through the data layer, then folds both
' outcomes into one status. FnRecordValidation unpacks the address grid XML, sends it to
' FnChkAsset and turns each returned error row into a captioned message. Both methods parse with
' ScrXmlSchema, append to the shared strerrmsg field and take field captions from ScrXmlCaption,
' so both properties must be set first.
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONO.DAL_CustInfo
Imports WELNONOFRW.FRW
Namespace BL_CustInfo
Public Class clsBl_IncomeTax
    Dim IntResult As Integer
    ''' <summary>
    ''' These are class fields. FnRecValdtn starts each call with a fresh StrRet.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String
    ''' <summary>
    ''' Filled by each FnRecValdtn parse, so a later call overwrites what an earlier one left.
    ''' </summary>
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String

    Dim str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' Tracks whether any check in FnRecValdtn failed: "-1" means none did, "0" means at least one
    ''' added a message. It is reset to "-1" at the start of each call.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam, strerrmsg1 As String
    Dim objdb As New clsDAL_MonBenefit
    Dim objthedll As New TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONOGEN.clsWELNONOGEN

    Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        Try
            '=========================================================Validations =========================================================
            '1.OTHER BANK ACCOUNT:
            '1.1 Branch validation: Value must be one of the existing Branch IDs from CBD document 
            '=========================================================================================================================  
            Dim strscrncd, OprBrId, tblname, fldname, strlang, strBrMsg, strCusMsg As String

            Dim blnvalid As Boolean
            Dim objSAMCommon As New DAL_SAMCommon
            dsOM = New Data.DataSet
            strretval = "-1"
            StrRet = New String(2) {}
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            strlang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' Both tables need at least one row. A missing table, row or column throws to the
            ' caller.
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0)("BrID")
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId")

            ' The branch check runs only for a non-empty BrID. An empty one is skipped without a
            ' message.
            If dsOM.Tables("CUS_tCusMst").Rows(0)("BrID") <> "" Then
                strscrncd = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' Needs TBLCONTROL row 0 with OprBrID. FnIsValidBrId receives the unique ID,
                ' branch, operating branch and screen code.
                OprBrId = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrID")
                tblname = "CUS_tOthBnkAcct"
                fldname = "BrId"

                blnvalid = objSAMCommon.FnIsValidBrId(strunqid, Brid, OprBrId, strscrncd)
                If blnvalid = False Then
                    ' The caption for CUS_tOthBnkAcct.BrId and the V025 text in the user's
                    ' language are combined by FnAssgnMsgParam before appending.
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, tblname, fldname)
                    strerrmsg1 = objthedll.FNReadResource("V025", strlang, "MSG")
                    strBrMsg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strBrMsg, "")
                    StrLclRet(1) = strerrmsg
                    ' A failed branch check sets the status to "0" at once. It also marks
                    ' strretval, so the final step yields "0" as well.
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                ' Clears the shared work fields once the branch check is done.
                tblname = ""
                fldname = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If


            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId") <> "" Then
                retval = objdb.FnCusIdchk(strunqid, CusId)
                ' Any reply other than "-1" from FnCusIdchk counts as a failure and adds V002. The
                ' V002 text is read for "en-US", unlike V025 above.
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strCusMsg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strCusMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If

            ' Comparing a string with the integer 1 makes VB convert the string to a number. Both
            ' "0" and Nothing become 0 and fail the test.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                ' The string "-1" is converted to the integer -1 on assignment, and the
                ' comparisons below convert the same way.
                intretval = "-1"
            End If

            ' With no failure, both markers are -1 and the result is "-1". A failed branch or
            ' customer check sets strretval to "0" and falls through to Else. Example: the branch
            ' is valid and FnCusIdchk returns "1", so StrRet(0) is "0" and slot 1 holds the V002
            ' message.
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            ' Here slot 1 holds the message text itself, not rebuilt screen XML. The next call
            ' allocates a new StrRet, so the array handed back is not reused.
            FnRecValdtn = StrRet

        Catch ex As Exception
            Dim strMsg As String = Err.Description
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Uses its own local ColnEntVar and StrLclRet. Of the fields FnRecValdtn uses, only strerrmsg
    ''' is changed here.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim DsRecords As New DataSet
        Dim DsSAMAddDetl As DataSet
        Dim DsAddDetlValdtn As DataSet
        Dim intC, i As Integer
        Dim Results As String
        Dim AddressXml, Lang, AddressMsg As String
        Dim strAppend, SelectClause, whereClause As String
        Dim StrLclRet(2), staRet1(2) As String
        Try
            ReDim StrLclRet(2), staRet1(2)
            DsAddDetlValdtn = New DataSet
            DsSAMAddDetl = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, DsRecords, strerrmsg, ScrXmlSchema)
            Lang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Needs SAM_tAddDetl row 0 with Address_GrdXml, a grid serialized as XML inside the
            ' screen XML.
            AddressXml = DsRecords.Tables("SAM_tAddDetl").Rows(0)("Address_GrdXml")
            ' The grid XML is loaded into a DataSet and written back out, and the escaped output
            ' is unescaped below before FnChkAsset receives it.
            DsSAMAddDetl = objthedll.FnXMLToDS(AddressXml, "")
            ' The nested Replace calls undo escaping, running innermost first. They turn &lt; into
            ' <, &gt; into >, &amp;quot; into a quote, &amp;lt; into <, and &amp;gt; followed by
            ' an encoded CR LF into >.
            AddressMsg = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(DsSAMAddDetl), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
            staRet1 = objdb.FnChkAsset(strunqid, AddressMsg)
            ' When FnChkAsset replies "1", its slot 1 is read as a table of error rows with
            ' ERRORNO, CTRL and VALUE columns.
            If staRet1(0) = "1" Then
                DsAddDetlValdtn = objthedll.FnXMLToDS(staRet1(1), "")
                ' Builds one message per row: FnGetMsg forms the text from the error number,
                ' language, control and caption, and the row's VALUE follows after a space.
                ' Example: two rows append two messages, each under its own ERRORNO. If the XML
                ' yields no table, Tables(0) throws.
                For i = 0 To DsAddDetlValdtn.Tables(0).Rows.Count - 1
                    strAppend = objXMLMsg.FnGetMsg(DsAddDetlValdtn.Tables(0).Rows(i)("ERRORNO"), Lang, DsAddDetlValdtn.Tables(0).Rows(i)("CTRL"), "SAM_tAddDetl", ScrXmlCaption)
                    strAppend = strAppend + " " + DsAddDetlValdtn.Tables(0).Rows(i)("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, DsAddDetlValdtn.Tables(0).Rows(i)("ERRORNO"), "VALIDATION", strAppend, "")
                Next
                ' Turns the "1" reply into status "0" and puts the collected messages in slot 1.
                staRet1(0) = "0"
                staRet1(1) = strerrmsg
            End If


            ' A direct "0" from FnChkAsset also yields "0". Any reply other than "0" or "1" gives
            ' "-1".
            If staRet1(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            StrLclRet(1) = strerrmsg
            ' Slot 1 ends as the screen XML rebuilt with strerrmsg, replacing the plain text set
            ' just above.
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, DsRecords, strerrmsg)

            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passed to every parse, so set it before calling either check.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
End Class
End Namespace
