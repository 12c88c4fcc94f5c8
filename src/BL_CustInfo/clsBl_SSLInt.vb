' Validates customer and address grid data from screen XML, parsed by FuncGetXMLString with
' ScrXmlSchema. FnRecValdtn checks the branch against the operating branch and menu through
' DAL_SAMCommon, and the customer through clsDAL_MonBenefit. It reports "0" in element 0 when
' either check fails. FnRecordValidation sends the address grid to FnChkAsset and turns each
' returned error row into a message. Messages build up in the strerrmsg field through
' FuncAppendMessage, and ScrXmlCaption supplies the field captions both methods put into them.
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports WELNONO.CUS.ValClass
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.DAL_THEMEPROCBS

Namespace BL_CustInfo
Public Class clsBl_SSLInt
    Private IntResult As Integer
    ''' <summary>
    ''' StrLclRet keeps its values between calls, unlike StrRet, which FnRecValdtn renews each time.
    ''' </summary>
    Private StrRet(2), StrLclRet(2) As String
    Private dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection

    Private objXMLMsg As New clsXMLMessage
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    Private strretval As String = "-1"
    Private intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' Supplies the customer ID check and the address grid check FnChkAsset.
    ''' </summary>
    Dim objdb As New WELNONO.DAL_CustInfo.clsDAL_MonBenefit
    Dim objthedll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
#Region "Record  Validation"
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet()
            strretval = "-1"
            StrRet = New String(2) {}
            Dim objDAL As New DAL_SAMCommon
            Dim Mnuid As String


            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Dim strlang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' The branch comes from CUS_tCusMst but the customer from CUS_tOthBnkAcct. Both tables
            ' need a first row, or the error reaches the caller.
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId")
            Dim _OprBrId As String

            If dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID") <> "" Then
                Mnuid = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' The operating branch comes from the TBLCONTROL row, which must exist whenever a
                ' branch is given.
                _OprBrId = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrID")
                Dim TableN, Column As String
                TableN = "CUS_tOthBnkAcct"
                Column = "BrId"

                ' A False result fails the branch. The caption is looked up under CUS_tOthBnkAcct
                ' even though the value came from CUS_tCusMst.
                Dim result As Boolean = objDAL.FnIsValidBrId(strunqid, Brid, _OprBrId, Mnuid)
                If result = False Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TableN, Column)
                    ' The V025 text uses the user's browser language, while the customer check
                    ' reads V002 in en-US.
                    strerrmsg1 = objthedll.FNReadResource("V025", strlang, "MSG")
                    Dim param As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", param, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                ' StrMsgParam and strerrmsg1 are fields, so they are emptied here rather than left
                ' holding the branch message.
                TableN = ""
                Column = ""
                StrMsgParam = ""
                strerrmsg1 = ""

            End If

            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId") <> "" Then
                retval = objdb.FnCusIdchk(strunqid, CusId)
                ' Any result other than "-1" fails the customer ID and adds a V002 message.
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim param As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", param, "")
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


            ' Worked cases: both checks pass → "-1"; either fails, which sets strretval to "0" →
            ' "0". The value "1" comes only when StrLclRet(0) is numerically 1 and neither check
            ' failed.
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet

        Catch objException As Exception
            ' Keeps the description in str, then rethrows the same exception unchanged.
            str = Err.Description
            Throw
        End Try

    End Function
#End Region

#Region "Grid level Validation"

    ''' <summary>
    ''' Returns "0" in element 0 when FnChkAsset reports grid errors or answers "0", and "-1"
    ''' otherwise. Element 1 holds the rebuilt screen XML.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Dim dsOrgMsg, dsAddGrd, dsErrors As DataSet
        Dim intA, intRow As Int32
        Dim strBrId As String
        Dim Column As String, TableN As String
        Dim strLang As String
        Dim strLclErrMsg, retVal As String
        Dim arrRet, arrRetVal As String()
        Dim strAddGrd As String

        Try

            dsOrgMsg = New DataSet
            arrRetVal = New String(2) {}
            arrRet = New String(2) {}
            dsAddGrd = New DataSet
            dsErrors = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsOrgMsg, strerrmsg, _ScrXmlSchema)

            strLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            TableN = "SAM_tAddDetl"

            ' The grid arrives as XML text in the first SAM_tAddDetl row; a missing row or table
            ' throws.
            strAddGrd = dsOrgMsg.Tables("SAM_tAddDetl").Rows(0)("Address_GrdXml")

            ' The round trip through a DataSet gives the grid in FnDSToXML's form before the
            ' unescaping below.
            dsAddGrd = objthedll.FnXMLToDS(strAddGrd, "")
            ' Order matters: single escapes are replaced first, then the double-escaped ones,
            ' which the first two replacements cannot match. Example:
            ' "&amp;lt;a&amp;gt;&amp;#xD;&amp;#xA;" becomes "<a>", dropping the escaped line
            ' break, and "&amp;quot;" becomes a double quote.
            strAddGrd = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(dsAddGrd), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")


            ' A "1" in element 0 is treated as errors found, with element 1 holding XML rows that
            ' carry ERRORNO, CTRL and VALUE.
            arrRetVal = objdb.FnChkAsset(strunqid, strAddGrd)
            If arrRetVal(0) = "1" Then
                dsErrors = objthedll.FnXMLToDS(arrRetVal(1), "")
                Dim strLclMsg As String
                ' Each error row becomes one message. FnGetMsg builds text for the error number in
                ' the user's language, using CTRL to pick the caption under SAM_tAddDetl, and
                ' VALUE follows after a space. For example, two rows append two messages, each
                ' under its own ERRORNO code.
                For i As Integer = 0 To dsErrors.Tables(0).Rows.Count - 1
                    strLclMsg = objXMLMsg.FnGetMsg(dsErrors.Tables(0).Rows(i).Item("ERRORNO"), strLang, dsErrors.Tables(0).Rows(i).Item("CTRL"), TableN, _ScrXmlCaption)
                    strLclMsg = strLclMsg & " " & dsErrors.Tables(0).Rows(i).Item("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dsErrors.Tables(0).Rows(i).Item("ERRORNO"), "VALIDATION", strLclMsg, "")
                Next

                ' The status becomes "0" even when the error table has no rows, in which case no
                ' message is added; an error result with no tables throws at Tables(0).
                arrRetVal(0) = "0"
                arrRetVal(1) = strerrmsg
            End If

            If arrRetVal(0) = "0" Then
                arrRet(0) = "0"
            Else
                arrRet(0) = "-1"
            End If
            arrRet(1) = strerrmsg
            ' Element 1 becomes the FuncSetXMLString result, replacing the plain message set just
            ' above.
            arrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOrgMsg, strerrmsg)
            Return arrRet

        Catch
            Throw
        End Try
    End Function
#End Region


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' Caption source for FnReadCaption and FnGetMsg when naming a failing field.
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
