' Validates a CUS_tOthBnkAcct record and a related address grid, and reports each result as a
' string array: element 0 holds a status code and element 1 holds a message or message XML.
' FnRecValdtn parses the incoming XML message and checks the branch id against the operator's
' branch. It then checks the customer id through the DAL, runs the DAL field checks and folds the
' three outcomes into one code. FnRecordValidation re-serializes an embedded grid, sends it to the
' DAL and turns each reported row into a localized message. Both methods append to the shared
' strerrmsg field.
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Linq
Imports System.DateTime
Imports WELNONO.DAL_CustInfo
Namespace BL_CustInfo
Public Class BL_OthBnkAcct
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_CustInfo.DAL_OthBnkAcct
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Accumulated message text. Each FuncAppendMessage call receives the current value and its
    ''' result is stored back, so messages from successive checks pile up. FnRecValdtn never clears
    ''' it; it is first handed to FuncGetXMLString.
    ''' </summary>
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' Outcome of the branch and customer-id checks: "-1" while both pass and "0" once either
    ''' fails. It is reset to "-1" on entry to FnRecValdtn.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN


#Region "fn record Validation"
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        Try
            strretval = "-1"
            StrRet = New String(2) {}
            dsOM = New DataSet
            Dim objSAMCommon As New DAL_SAMCommon
            Dim boolret As Boolean

            ' Fills ColnEntVar and dsOM using the screen schema. Later reads take Rows(0) of named
            ' tables, so a message lacking CUS_tCusMst or CUS_tOthBnkAcct, or with either table
            ' empty, throws, and the Catch rethrows.
            Call objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Dim Evlangid As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            Brid = dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            Dim pstrColumnName As String
            Dim pstrTableName As String
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId")
            'validation for brid
            If dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID") <> "" Then
                Dim evnMnu As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim OprBrid As String = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrID")
                pstrTableName = "CUS_tOthBnkAcct"
                pstrColumnName = "BrId"
                ' A False result appends message V025 in the user's language, filled with the
                ' caption of the BrId column, and sets strretval to "0". The menu id and
                ' TBLCONTROL are read only when BrID is non-empty.
                boolret = objSAMCommon.FnIsValidBrId(strunqid, Brid, OprBrid, evnMnu)
                If boolret = False Then
                    Dim str As String
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, pstrTableName, pstrColumnName)
                    strerrmsg1 = objthedll.FNReadResource("V025", Evlangid, "MSG")
                    str = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", str, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If

                pstrTableName = ""
                pstrColumnName = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId") <> "" Then
                ' Any result other than "-1" counts as a failure and appends V002. This resource
                ' is read with "en-US" rather than the user's language.
                retval = objDAL.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    Dim str As String
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    str = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", str, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If
            'added for those forms which will not have grids

            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, CusId)
            ' The string element is compared with the number 1, so it is converted to a number,
            ' and a non-numeric value throws. On 1, the DAL's message replaces StrRet(1),
            ' including any V025 or V002 text stored there.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If

            ' StrRet(0) is "-1" when FnchkFlds did not return 1 and neither earlier check failed,
            ' "1" when it returned 1 and neither failed, and otherwise "0". For example, an
            ' accepted branch, FnCusIdchk returning "-1" and FnchkFlds returning 1 give intretval
            ' 1 and strretval "-1", so the result is "1".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            Else
                If intretval = "1" And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If

            End If
            Return StrRet

        Catch ex As Exception
            Dim expStr As String
            expStr = Err.Description
            Throw
        End Try
    End Function
#End Region
#Region "FnRecordValidation"

    'FUNCTION TO VALIDATE GRID ROWS
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        ' The local StrRet, StrLclRet and ColnEntVar shadow the same-named fields, which this
        ' method leaves untouched; strerrmsg is the shared field.
        Try
            Dim ds As New DataSet
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            Dim dtset As New DataSet
            Dim dtsetchk As New DataSet
            Dim ColnEntVar() As Collection

            Call objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)

            Dim Evlangid As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            Dim pstrTableName As String = "SAM_tAddDetl"
            Dim StrColumnName As String
            Dim StrGridXML As String
            Dim StrGridKeyXML As String
            'convert grid xml to dataset
            StrGridXML = ds.Tables("SAM_tAddDetl").Rows(0).Item("Address_GrdXml")
            ' The grid is loaded into a DataSet and written back with FnDSToXML, so the DAL
            ' receives FnDSToXML's serialization once the replacements unescape it.
            dtset = objthedll.FnXMLToDS(StrGridXML, "")
            ' Unescapes the serialized grid: "&lt;Row&gt;" becomes "<Row>", "&amp;quot;" becomes a
            ' double quote, and an escaped ">" followed by an escaped CR LF becomes ">".
            StrGridKeyXML = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(dtset), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
            'if there is duplicate 
            StrLclRet = objDAL.FnChkAsset(strunqid, StrGridKeyXML)
            ' On "1", the second element is parsed as XML whose first table has ERRORNO, CTRL and
            ' VALUE columns.
            If StrLclRet(0) = "1" Then 'dtset is row duplicate
                dtsetchk = objthedll.FnXMLToDS(StrLclRet(1), "")
                Dim strerr As String
                For introw As Integer = 0 To dtsetchk.Tables(0).Rows.Count - 1
                    ' Each row appends one message under its ERRORNO: the text in the user's
                    ' language with CTRL's caption from SAM_tAddDetl, then a space and the row's
                    ' VALUE. Two rows therefore add two messages.
                    strerr = objXMLMsg.FnGetMsg(dtsetchk.Tables(0).Rows(introw).Item("ERRORNO"), Evlangid, dtsetchk.Tables(0).Rows(introw).Item("CTRL"), pstrTableName, _ScrXmlCaption)
                    strerr = strerr + " " + dtsetchk.Tables(0).Rows(introw).Item("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dtsetchk.Tables(0).Rows(introw).Item("ERRORNO"), "VALIDATION", strerr, "")
                Next
                StrLclRet(0) = "0"
                StrLclRet(1) = strerrmsg
            End If
            ' A DAL answer of "0", or "1" rewritten to "0" above, gives status "0"; any other code
            ' gives "-1".
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"

            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = strerrmsg
            ' StrRet(1) ends up holding the XML that FuncSetXMLString builds from the entity
            ' variables, the parsed dataset and the accumulated messages.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function
#End Region
    ''' <value>sets the property of Screen XML Schema for query</value>
    ''' <purpose>sets the property of Screen XML Schema for query</purpose>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <value>sets the property of Screen XML Caption for query</value>
    ''' <purpose>sets the property of Screen XML Caption for query</purpose>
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
