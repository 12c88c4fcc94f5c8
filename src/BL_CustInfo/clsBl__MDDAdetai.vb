Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.DAL_CustInfo
Imports System.text
''' <summary>
''' Description: This class contains the functions for  validating Bl_MDDADetail 
''' Creation Date : 15-Feb-2010
''' </summary>
''' <remarks></remarks>

Namespace BL_CustInfo
''' <summary>
''' Validates branch and customer IDs, and an address grid, for MDDA details. Results are kept in
''' instance fields. FnRecValdtn resets strretval to "-1" and StrRet at the start of each call.
''' </summary>
Public Class clsBl__MDDAdetai
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim objdb As New WELNONO.DAL_CustInfo.clsDAL_MonBenefit
    Dim objthedll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN

#Region "Record Validation"

    ''' <summary>
    ''' FnRecValdtn for Bl_MDDADetails Table
    ''' Description:  For Validating all fields present in the Table
    ''' </summary>
    ''' <param name="strunqid">This param contains unique ID</param>
    ''' <param name="XMLmsg">Input Xml which contains field details from the FrontEnd</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        ' Row 0 of CUS_tCusMst and row 0 of CUS_tOthBnkAcct must exist and hold string values.
        ' Otherwise an exception is raised and rethrown by the Catch below.
        Try
            Dim StrBrId As String
            Dim strscrid As String
            Dim strlang As String
            Dim ApprovedBy As String
            Dim strOprBrId, CopyCheck As String
            Dim blnisvalid As Boolean
            Dim objSAMCommon As New DAL_SAMCommon
            Dim strMsg As String
            Dim strTabName, strfieldname As String
            dsOM = New DataSet
            strretval = "-1"
            StrRet = New String(2) {}
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            strlang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId")
            ''BrId Validation
            If dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID") <> "" Then
                strscrid = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strOprBrId = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrID")
                strTabName = "CUS_tOthBnkAcct"
                strfieldname = "BrId"
                ' The branch is checked against the operating branch in TBLCONTROL and the screen
                ' ID. On failure the V025 text uses the caption of CUS_tOthBnkAcct.BrId in the
                ' user's language.
                blnisvalid = objSAMCommon.FnIsValidBrId(strunqid, Brid, strOprBrId, strscrid)
                If blnisvalid = False Then
                    StrMsgParam = objXMLMsg.FnReadCaption(_ScrXmlCaption, strTabName, strfieldname)
                    strerrmsg1 = objthedll.FNReadResource("V025", strlang, "MSG")
                    strMsg = objXMLMsg.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"

                End If
                ' These shared fields are cleared so that no caption or message text from the
                ' branch check is carried into later use.
                strTabName = ""
                strfieldname = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            ''CusId Validation
            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId") <> "" Then
                retval = objdb.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strMsg = objXMLMsg.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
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
                ' The string "-1" is converted to the Integer -1 on assignment.
                intretval = "-1"
            End If

            ' Status "0" means at least one message was appended. For example, a failed branch
            ' check sets strretval to "0", which lands in the Else branch.
            If intretval = -1 And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = 1 And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Dim strerror As String
            strerror = Err.Description
            Throw

        End Try
    End Function

#End Region

#Region "Form  Validation"

    ''' <summary>
    ''' FnRecordValidation for MDDA Details
    ''' </summary>
    ''' <param name="strunqid">This param contains unique ID</param>
    ''' <param name="strxml">Input Xml which contains field details from the FrontEnd</param>
    ''' <returns>stringarray.</returns>
    ''' <remarks></remarks>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        ' Reads Address_GrdXml from row 0 of SAM_tAddDetl and loads it into a DataSet. Element 0
        ' of the result is the status and element 1 is the screen XML rebuilt with strerrmsg.
        Dim ColnEntVar() As Collection
        Dim DsCudetl As DataSet
        Dim str As String
        Dim i As Integer
        Dim dsGrdXml, dsres As DataSet
        Dim StrReturnstring(2), StrRetArray(2) As String
        Dim CTable As String = "SAM_tAddDetl"
        Dim strMsg As String
        Dim strlang As String
        Dim strwherecondn As String
        Dim strwherefld As String
        Try
            DsCudetl = New DataSet
            dsGrdXml = New DataSet
            dsres = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, DsCudetl, strerrmsg, _ScrXmlSchema)
            strlang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            str = CStr(DsCudetl.Tables("SAM_tAddDetl").Rows(0).Item("Address_GrdXml"))
            dsGrdXml = objthedll.FnXMLToDS(str, "")
            ' Undoes one and two levels of entity encoding. "&lt;Row&gt;" becomes "<Row>",
            ' "&amp;quot;" becomes a double quote, and an encoded ">" followed by an encoded CR LF
            ' becomes a bare ">", dropping the line break. Replacements only insert <, > or a
            ' quote, and none of these occurs in any pattern, so no replacement creates a match
            ' for a later one.
            str = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(dsGrdXml), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")

            StrReturnstring = objdb.FnChkAsset(strunqid, str)
            If StrReturnstring(0) = "1" Then
                dsres = objthedll.FnXMLToDS(StrReturnstring(1), "")
                For i = 0 To dsres.Tables(0).Rows.Count - 1
                    ' Each result row needs ERRORNO, CTRL and VALUE columns. Captions are looked
                    ' up against SAM_tAddDetl.
                    strMsg = objXMLMsg.FnGetMsg(dsres.Tables(0).Rows(i).Item("ERRORNO"), strlang, dsres.Tables(0).Rows(i).Item("CTRL"), CTable, _ScrXmlCaption)
                    strMsg = strMsg + " " + dsres.Tables(0).Rows(i).Item("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dsres.Tables(0).Rows(i).Item("ERRORNO"), "VALIDATION", strMsg, "")
                Next
                StrReturnstring(0) = "0"
                StrReturnstring(1) = strerrmsg
            End If

            If StrReturnstring(0) = "0" Then
                StrRetArray(0) = "0"
            Else
                StrRetArray(0) = "-1"
            End If
            StrRetArray(1) = strerrmsg
            StrRetArray(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, DsCudetl, strerrmsg)
            Return StrRetArray
        Catch ex As Exception
            Throw

        End Try

    End Function

#End Region

#Region "PROPERTIES DECLARATION"

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get

        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set

    End Property

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get

        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set

    End Property

#End Region

End Class
End Namespace
