' Validates customer account and address data sent in as XML messages, reporting problems as
' VALIDATION message entries. FnRecValdtn parses the message into a DataSet and entity-variable
' collections. It then checks the branch ID through DAL_SAMCommon and the customer ID through
' clsDAL_MonBenefit. FnRecordValidation sends the address grid to clsDAL_MonBenefit.FnChkAsset and
' turns each returned error row into a message. Set ScrXmlSchema and ScrXmlCaption first, because
' parsing uses the schema and message labels come from the captions.
Imports WELNONO.DAL_CustInfo
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Namespace BL_CustInfo
Public Class clsBl_LIC

    Dim IntResult As Integer
    ''' <summary>
    ''' Result pair returned by FnRecValdtn: element 0 is a status code ("-1", "1" or "0") and
    ''' element 1 is the message XML.
    ''' </summary>
    Dim StrRet(2) As String
    ''' <summary>
    ''' Unlike StrRet, this field is not reallocated at the start of FnRecValdtn, so its values
    ''' carry over between calls on the same instance.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objXMLMsg As New clsXMLMessage()
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Private str As String
    Private CusId As String
    Private Brid As String

    Private retval As String
    ''' <summary>
    ''' FnRecValdtn resets strretval to "-1" at the start of each call.
    ''' </summary>
    Private strretval As String = "-1"
    Private intretval As Integer
    Private StrMsgParam As String
    Private strerrmsg1 As String
    ''' <summary>
    ''' Data access object that supplies FnCusIdchk and FnChkAsset.
    ''' </summary>
    Dim objdb As New clsDAL_MonBenefit
    Dim objthedll As New StrManip
    Dim objbnksysgen As New clsWELNONOGEN
#Region "Common Function For Add,Edit, Delete Mode"
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            Dim IsValid As Boolean
            dsOM = New DataSet()
            strretval = "-1"
            StrRet = New String(2) {}
            Dim objSAMcom As New DAL_SAMCommon
            ' Fills ColnEntVar and dsOM from the message; the tables CUS_tCusMst, CUS_tOthBnkAcct
            ' and TBLCONTROL each need at least one row, or the Rows(0) reads below throw.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Dim lang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0)("BrID")
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId")
            If dsOM.Tables("CUS_tCusMst").Rows(0)("BrID") <> "" Then
                Dim mnuId As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim OprBrID As String = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrID")
                Dim Coltablename As String = "CUS_tOthBnkAcct"
                Dim Colname As String = "BrId"
                ' The branch is checked against the operator's branch from TBLCONTROL and the menu
                ' ID from the entity variables.
                IsValid = objSAMcom.FnIsValidBrId(strunqid, Brid, OprBrID, mnuId)
                If Not IsValid Then
                    ' The caption of the BrId column is placed into resource text V025 in the
                    ' user's browser language, then appended to strerrmsg.
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Coltablename, Colname)
                    strerrmsg1 = objthedll.FNReadResource("V025", lang, "MSG")
                    Dim strerrstring1 As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrstring1, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                ' Clears the shared message temporaries so the customer-ID check starts from empty
                ' values.
                Coltablename = ""
                Colname = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If
            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId") <> "" Then
                ' A return of "-1" means the check passed; any other value, for example "1", adds
                ' message V002 and sets strretval to "0".
                retval = objdb.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(Me.ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strerrstring As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrstring, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If

            ' Combines the two flags: element 0 becomes "-1" when both stay -1, "1" when only
            ' intretval is 1, and "0" in every other case.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf (intretval = "1" And strretval = "-1") Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet

        Catch ex As Exception
            ' The description is read, but the original exception is rethrown unchanged.
            Dim strerr As String
            strerr = Err.Description
            Throw
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Validates address rows and returns a pair: element 0 is "0" on failure and "-1" otherwise,
    ''' and element 1 is the rebuilt message XML.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Try

            Dim ColnEntVar() As Collection
            Dim dsBRW As New DataSet
            Dim dssam, dsaddList As New DataSet
            Dim grdXML, strerr, lang As String
            Dim row, count As Integer
            Dim Strret(2), ValidateXML(2) As String
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsBRW, strerrmsg, _ScrXmlSchema)
            lang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim TblName As String = "SAM_tAddDetl"
            ' The grid arrives as an XML string in the first row; it goes through a DataSet and
            ' back to XML before being unescaped.
            grdXML = dsBRW.Tables("SAM_tAddDetl").Rows(0)("Address_GrdXml")
            dsaddList = objthedll.FnXMLToDS(grdXML, "")
            ' Replace &lt; and &gt; first, then the doubly escaped forms. For example,
            ' "&amp;quot;" becomes a double quote, and "&amp;gt;&amp;#xD;&amp;#xA;" (an escaped
            ' ">" plus CR LF) becomes ">".
            Dim addDetailsXML As String = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(dsaddList), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")
            ' When element 0 of the result is "1", element 1 holds XML rows with ERRORNO, CTRL and
            ' VALUE columns.
            ValidateXML = objdb.FnChkAsset(strunqid, addDetailsXML)
            If ValidateXML(0) = "1" Then
                dssam = objthedll.FnXMLToDS(ValidateXML(1), "")
                For row = 0 To dssam.Tables(0).Rows.Count - 1
                    ' Each row yields one entry: the message text labelled with the CTRL caption
                    ' from SAM_tAddDetl, followed by a space and the offending value. Two error
                    ' rows therefore append two entries.
                    strerr = objXMLMsg.FnGetMsg(dssam.Tables(0).Rows(row)("ERRORNO"), lang, dssam.Tables(0).Rows(row)("CTRL"), TblName, _ScrXmlCaption)
                    strerr = (strerr & " ") + dssam.Tables(0).Rows(row)("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dssam.Tables(0).Rows(row)("ERRORNO"), "VALIDATION", strerr, "")
                Next
                ' Marks the result as failed so the status check below returns "0".
                ValidateXML(0) = "0"
                ValidateXML(1) = strerrmsg
            End If

            If ValidateXML(0) = "0" Then
                Strret(0) = "0"
            Else
                Strret(0) = "-1"
            End If

            Strret(1) = strerrmsg
            ' Replaces the bare message with XML built from the entity variables, the parsed
            ' DataSet and the messages.
            Strret(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsBRW, strerrmsg)
            Return Strret
        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Schema used by both validation methods when parsing incoming XML.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return Me._ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Caption source used to label fields in validation messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return Me._ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
End Class
End Namespace
