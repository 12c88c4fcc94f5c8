' Validates the branch id and customer id of a professional-tax record supplied as screen XML, and
' checks an address grid through FnChkAsset. FnRecValdtn parses the XML into the instance DataSet
' dsOM and the ColnEntVar collections. It asks DAL_SAMCommon whether the branch is valid for the
' operating branch and menu, asks clsDAL_MonBenefit about the customer id, and adds a V025 or V002
' message for each failure. FnRecordValidation works on local copies, maps each error row the DAL
' returns to a localised message, and returns a status with rebuilt message XML. ScrXmlSchema and
' ScrXmlCaption must be set before either method runs.
Imports System.data
Imports System.data.sqlclient
Imports System.Xml
Imports System.io
Imports THEMEPROCBSFRW
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTXMLMessage

Namespace BL_CustInfo
    ''' <summary>
    ''' Validates the branch and customer id on a professional-tax record and collects validation
    ''' messages. Status fields are instance fields; FnRecValdtn resets strretval to "-1" and StrRet
    ''' at the start of each call.
    ''' </summary>
    Public Class clsBl_ProfessionalTax
        Dim IntResult As Integer
        Dim StrRet(2) As String
        ''' <summary>
        ''' FnRecValdtn does not reallocate this array, so its contents carry over between calls on
        ''' one instance; only StrRet and strretval are reset.
        ''' </summary>
        Dim StrLclRet(2) As String
        Dim dsOM As System.Data.DataSet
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

                ' Parsing must come first, because Lang, the menu id and every table row read
                ' below come from what this call fills.
                objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)

                Dim Lang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                ' The first rows of CUS_tCusMst and CUS_tOthBnkAcct are required. A missing row
                ' throws, and the Catch below rethrows it.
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
                    ' The operating branch comes from the first TBLCONTROL row and the menu id
                    ' from the entity variables.
                    strIsValid = objsamco.FnIsValidBrId(strunqid, Brid, strOprBrId, strMnUID)
                    If (strIsValid = False) Then
                        ' The CUS_tOthBnkAcct.BrId caption is filled into the V025 text, read in
                        ' the user's language, and the result is appended to strerrmsg.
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
                    retval = objdb.FnCusIdchk(strunqid, CusId)
                    ' Only a result of exactly "-1" passes; any other value adds the V002 message,
                    ' which is read in en-US rather than Lang.
                    If retval <> "-1" Then
                        StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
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

                ' Traced: with no failures, strretval is "-1" and intretval is -1, giving "-1". If
                ' either check failed, strretval is "0" and the final branch returns "0". A status
                ' of "1" needs StrLclRet(0) to hold 1 while strretval is still "-1".
                If intretval = "-1" And strretval = "-1" Then
                    StrRet(0) = "-1"
                ElseIf intretval = "1" And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If
                ' StrRet(1) holds the accumulated message XML only when a check failed; StrRet(2)
                ' is never set.
                Return StrRet
            Catch ex As Exception
                Dim loc As String = Err.Description
                Throw

            End Try
        End Function

        ''' <summary>
        ''' Checks the address grid from the first SAM_tAddDetl row. The grid XML column is
        ''' round-tripped through a DataSet, unescaped and sent with the unique id to FnChkAsset.
        ''' The reply's first element is a status, and its second is an error list when the status
        ''' is "1".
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
                ' A local ColnEntVar and DataSet are used here, so the instance fields set by
                ' FnRecValdtn stay as they were.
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
                ' Single-encoded "&lt;" and "&gt;" are replaced before the double-encoded forms.
                ' For example, "&amp;lt;Row" becomes "<Row", and "&amp;gt;" followed by encoded CR
                ' LF becomes ">".
                addressXML = Replace(Replace(Replace(Replace(Replace(objdeve.FnDSToXML(dsaddr), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
                strrec = objdb.FnChkAsset(strunqid, addressXML)
                If strrec(0) = "1" Then
                    dsErrors = objdeve.FnXMLToDS(strrec(1), "")
                    ' One message per error row: ERRORNO selects the text in Lang, CTRL selects
                    ' the caption within SAM_tAddDetl, and VALUE is appended after a space.
                    For j = 0 To dsErrors.Tables(0).Rows.Count - 1
                        str = objXMLMsg.FnGetMsg(dsErrors.Tables(0).Rows(j)("ERRORNO"), Lang, dsErrors.Tables(0).Rows(j)("CTRL"), TblName, ScrXmlCaption)
                        str = str & " " & dsErrors.Tables(0).Rows(j)("VALUE")
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dsErrors.Tables(0).Rows(j)("ERRORNO"), "VALIDATION", str, "")
                    Next
                    ' Setting "0" here marks failure for the check below. For example, a reply of
                    ' "1" with three error rows adds three messages and returns "0". A reply of
                    ' "0" also returns "0", and any other status returns "-1".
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
                ' This replaces the line above, so the caller receives XML rebuilt from the entity
                ' variables, the DataSet and the message list.
                StrRetval(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                Return StrRetval
            Catch ex As Exception
                Throw
            End Try
        End Function
        '********************************************************************************
        '*Remarks  :   For Setting XMLSchema Path
        '********************************************************************************
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property
        '********************************************************************************
        '*Remarks  :   For Setting XML Caption Path
        '********************************************************************************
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
