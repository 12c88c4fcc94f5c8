' Validates an exit record that arrives as XML. FnRecValdtn loads the XML into a DataSet and
' checks the branch against the operating branch and menu. It then checks the customer ID through
' clsDAL_MonBenefit and returns a status and the messages it has built up. FnRecordValidation
' takes the address grid XML from SAM_tAddDetl, unescapes it, passes it to FnChkAsset and turns
' each error row returned into a message. Both methods share the strerrmsg and objXMLMsg fields
' and read ScrXmlSchema and ScrXmlCaption, so set those properties before calling either one.
Imports Microsoft.VisualBasic
Imports System
Imports System.Xml
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_CustInfo
Imports System.Xml.XPath
Imports WELNONOFRW.FRW.TTDeveloper



Namespace BL_CustInfo
''' <summary>
''' Validates an exit record sent as XML and returns a two-element status and message array.
''' FnRecValdtn resets its status and result array at the start of each call.
''' </summary>
Public Class clsBl_EmpExit
#Region "Variables Used"
    Private IntResult As Integer
    ''' <summary>
    ''' The upper bound of 2 gives three slots; element 0 holds the status and element 1 the message
    ''' text.
    ''' </summary>
    Private StrRet(2) As String
    ''' <summary>
    ''' Unlike StrRet, this field is not recreated per call, and FnRecValdtn only ever writes "0"
    ''' into element 0.
    ''' </summary>
    Private StrLclRet(2) As String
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
    Private retval As String
    ''' <summary>
    ''' Stays "-1" while every check in the current call passes and becomes "0" once any check
    ''' fails.
    ''' </summary>
    Dim strretval As String = "-1"
    Private intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
#End Region

    Dim objdb As New clsDAL_MonBenefit
    Dim objthedll As New StrManip
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            strretval = "-1"
            StrRet = New String(2) {}
            Dim ObjDALSAMCommon As New DAL_SAMCommon.DAL_SAMCommon
            Dim BrVal As Boolean
            Dim strActBrID As String
            'Loads the XML Message to DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' ColnEntVar is read only after the load call above fills it; evUsrBrwLang sets the
            ' language of the V025 text only.
            Dim strBrwLang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim strTblName As String
            Dim strClmName As String


            ' Rows(0) needs at least one row in CUS_tCusMst and CUS_tOthBnkAcct; otherwise the
            ' exception reaches the caller.
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0)("BrID")
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId")
            ' An empty BrID skips the branch check, including the TBLCONTROL lookup, so TBLCONTROL
            ' needs a row only when a branch is supplied.
            If dsOM.Tables("CUS_tCusMst").Rows(0)("BrID") <> "" Then
                Dim strMnuId As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strActBrID = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrID")
                strTblName = "CUS_tOthBnkAcct"
                strClmName = "BrId"
                ' A False result adds V025, with the BrId caption of CUS_tOthBnkAcct as its
                ' parameter.
                BrVal = ObjDALSAMCommon.FnIsValidBrId(strunqid, Brid, strActBrID, strMnuId)
                If BrVal = False Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblName, strClmName)
                    strerrmsg1 = objthedll.FNReadResource("V025", strBrwLang, "MSG")
                    Dim StrBuildMsgPar As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", StrBuildMsgPar)
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                ' Clears the message parts so the customer ID check starts empty.
                strTblName = ""
                strClmName = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0)("CusId") <> "" Then
                ' Any return other than "-1" counts as a failure and adds V002.
                retval = objdb.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    ' The language is fixed as en-US here, rather than strBrwLang.
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim StrBuildMsgPar As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrBuildMsgPar)
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If

            ' The string is converted to a number for this test; "0" does not equal 1, so the Else
            ' branch sets intretval to -1 by converting "-1".
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' Worked trace: when both checks pass, strretval is "-1" and intretval is -1, so
            ' StrRet(0) = "-1"; after a failed check strretval is "0" and the Else branch gives
            ' "0".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Dim strerror As String = Err.Description
            ' Throw with no argument rethrows the same exception with its original stack trace.
            Throw
        End Try
    End Function
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Try
            ' This local shadows the field, so the entity values loaded here stay apart from those
            ' FnRecValdtn uses.
            Dim ColnEntVar() As Collection
            Dim ObjectData As New DataSet
            Dim strRetval1(2) As String
            Dim strRet(2) As String
            Dim StrMsg As String
            Dim dsAddDetl As DataSet = New DataSet
            Dim dsGridData As DataSet = New DataSet

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ObjectData, strerrmsg, _ScrXmlSchema)
            Dim strBrwLang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim TblName As String = "SAM_tAddDetl"
            ' Needs at least one row in SAM_tAddDetl; the cell holds the grid as its own XML
            ' string.
            Dim grddata As String = ObjectData.Tables("SAM_tAddDetl").Rows(0)("Address_GrdXml")
            dsAddDetl = objthedll.FnXMLToDS(grddata)
            ' Passes the grid through a DataSet and back, then unescapes it, e.g.
            ' "&amp;lt;Row&amp;gt;&amp;#xD;&amp;#xA;" becomes "<Row>"; a "&amp;gt;" without the
            ' trailing CR/LF entities stays as it is.
            Dim xmlData As String = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(dsAddDetl), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")

            strRetval1 = objdb.FnChkAsset(strunqid, xmlData)
            ' "1" means element 1 carries an XML list of errors with ERRORNO, CTRL and VALUE
            ' columns.
            If strRetval1(0) = "1" Then
                dsGridData = objthedll.FnXMLToDS(strRetval1(1))
                Dim ictr As Integer
                ' Each row adds the ERRORNO text with its CTRL caption, then a space and the
                ' VALUE; an empty table adds nothing but still marks the result "0".
                For ictr = 0 To dsGridData.Tables(0).Rows.Count - 1
                    StrMsg = objXMLMsg.FnGetMsg(dsGridData.Tables(0).Rows(ictr).Item("ERRORNO"), strBrwLang, dsGridData.Tables(0).Rows(ictr).Item("CTRL"), TblName, ScrXmlCaption)
                    StrMsg = StrMsg + " " + dsGridData.Tables(0).Rows(ictr).Item("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dsGridData.Tables(0).Rows(ictr).Item("ERRORNO"), "VALIDATION", StrMsg)
                Next
                strRetval1(0) = "0"
                strRetval1(1) = strerrmsg
            End If

            ' A "1" from FnChkAsset is reported as "0", and any value other than "0" is reported
            ' as "-1".
            If strRetval1(0) = "0" Then
                strRet(0) = "0"
            Else
                strRet(0) = "-1"
            End If
            strRet(1) = strerrmsg
            'Sends the messages in XML Format
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ObjectData, strerrmsg)
            Return strRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passed to FuncGetXMLString when either method loads its XML.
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
    ''' Source of the captions used for BrId, CusId and grid-control names in messages.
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
