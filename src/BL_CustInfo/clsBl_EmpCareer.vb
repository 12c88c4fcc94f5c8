#Region "Imports "

Imports System.Data.SqlClient
Imports System.Math
Imports DAL_CUSTINFO
Imports WELNONO.WELNONOGEN

Imports WELNONOFRW
Imports WELNONO.DAL_CustInfo
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
#End Region

Namespace BL_CustInfo
''' <summary>
''' Validation for the customer other-bank-account screen. Status, message buffer and ids live in
''' instance fields; FnRecValdtn resets the status and result array at the start of each call.
''' </summary>
Public Class clsBl_EmpCareer
    'tag_Tag_Rec_ADD_Mode_Validation_001
    Private IntResult As Integer
    'tag_Tag_Rec_ADD_Mode_Validation_002
    Private StrRet(2) As String
    'tag_Tag_Rec_ADD_Mode_Validation_003
    Private StrLclRet(2) As String


#Region "Declaration"
    'tag_Tag_Rec_ADD_ModeValidCheck_Var_001
    Private dsOM As DataSet
    'tag_Tag_Rec_ADD_ModeValidCheck_Var_002
    Private colParam As Collection
    'tag_Tag_Rec_ADD_ModeValidCheck_Var_003
    Private ColnEntVar() As Collection

#End Region


#Region "Validation - OnAdd Mode"

    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Shared message buffer for both validation functions. It is appended to and never cleared in
    ''' this class, so messages from an earlier call on the same instance remain in it.
    ''' </summary>
    Private strerrmsg As String

    'tag_Tag_Rec_ADD_ModeValidCheck_Fn
   
    ''' <summary>
    ''' Error checking while inserting. Mandatory fields are checked
    ''' </summary>
    ''' <param name="strunqid"></param>
    ''' <param name="XMLmsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Dim res As Boolean
        Dim ObjCommon As DAL_SAMCommon
        Dim strOprBrId, strTblNme, StrCntrlId, strMnuId, Lang, strMsg As String
        Try
            dsOM = New DataSet
            strretval = "-1"
            StrRet = New String(2) {}
            ObjCommon = New DAL_SAMCommon
            '@ Function to convert the colmn,entity values of XMLmsg to dataset
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            'get language
            Lang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            '@ Vldns to chk if BrId is mappd 
            Brid = dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID")

            ' Both CUS_tCusMst and CUS_tOthBnkAcct must have a first row. A missing table or row
            ' throws to the caller.
            CusId = dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId")

            ' An empty BrID skips the branch mapping check, so no V025 can be raised for it.
            If dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID") <> "" Then
                strMnuId = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strOprBrId = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrID")
                strTblNme = "CUS_tOthBnkAcct"
                StrCntrlId = "BrId"
                ' A False result appends V025, with the BrId caption as its message parameter, and
                ' marks the result "0".
                res = ObjCommon.FnIsValidBrId(strunqid, Brid, strOprBrId, strMnuId)
                If (res = False) Then
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTblNme, StrCntrlId)
                    strerrmsg1 = objthedll.FNReadResource("V025", Lang, "MSG") 'get the err msg.. starts
                    strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                ' StrMsgParam and strerrmsg1 are class fields, so they are cleared here to keep
                ' the branch caption out of the next message.
                strTblNme = "" : StrCntrlId = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            If dsOM.Tables("CUS_tOthBnkAcct").Rows(0).Item("CusId") <> "" Then
                retval = objdb.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tOthBnkAcct", "CusId")
                    ' This message is read in en-US, while V025 above uses the user's browser
                    ' language.
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG") 'get the err msg.. starts
                    strMsg = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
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
                intretval = "-1" ''dal return value
            End If
            ' Final status is "-1" when no check failed, "1" when a passing result carries a
            ' message, and "0" otherwise. For example, an unmapped branch sets strretval to "0",
            ' so StrRet(0) becomes "0".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1" ''vald rslt
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If

            ' Element 0 holds the status and element 1 holds the accumulated error XML.
            Return StrRet
        Catch ex As Exception
            Dim StrError As String
            StrError = Err.Description
            Throw

        End Try

    End Function

    'tag_Rec_ADD_ModeExec
    Private str As String
    Private CusId As String
    Private Brid As String
    Private retval As String
    ''' <summary>
    ''' Reset to "-1" at the start of each FnRecValdtn call and changed to "0" when a check fails.
    ''' </summary>
    Private strretval As String = "-1"
    Private intretval As Integer
#End Region

#Region "Recheck"

    Private StrMsgParam As String
    Private strerrmsg1 As String
    Private objdb As New WELNONO.DAL_CustInfo.clsDAL_PerBenefit
    Private objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String

    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim StrXmlAddress_Grd As String
        Dim dsOM, ds_Address_Grd, ds_Address_Grd1 As DataSet
        Dim x As Integer
        Dim strMsg, strTmpMsg, lang As String
        Dim StrResult(2), StrLclRet(2) As String
        Try
            dsOM = New DataSet
            ds_Address_Grd = New DataSet
            ds_Address_Grd1 = New DataSet

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            lang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang") 'get language

            Dim strTblNme As String
            strTblNme = "SAM_tAddDetl"

            ' The grid arrives as a nested XML string in the first row of SAM_tAddDetl and is
            ' parsed into its own DataSet.
            StrXmlAddress_Grd = dsOM.Tables("SAM_tAddDetl").Rows(0).Item("Address_GrdXml")

            ds_Address_Grd = objthedll.FnXMLToDS(StrXmlAddress_Grd, "")
            Dim Grd_Address As String
            ' The Replace order unescapes "&lt;" and "&gt;" first, then the double-escaped forms.
            ' For example, "&amp;quot;" becomes a double quote, and an escaped ">" followed by an
            ' escaped CR LF collapses to ">".
            Grd_Address = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(ds_Address_Grd), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", Chr(34)), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">") 'convert ds to xml with starting and ending tags
            StrLclRet = objdb.FnChkAsset(strunqid, Grd_Address)
            If StrLclRet(0) = "1" Then
                ds_Address_Grd1 = objthedll.FnXMLToDS(StrLclRet(1), "")
                For i As Integer = 0 To ds_Address_Grd1.Tables(0).Rows.Count - 1
                    ' Each error row must supply ERRORNO, CTRL and VALUE. The text is the
                    ' localized message, a space, then VALUE.
                    strTmpMsg = objXMLMsg.FnGetMsg(ds_Address_Grd1.Tables(0).Rows(i).Item("ERRORNO"), lang, ds_Address_Grd1.Tables(0).Rows(i).Item("CTRL"), strTblNme, _ScrXmlCaption)
                    strTmpMsg = strTmpMsg + " " + ds_Address_Grd1.Tables(0).Rows(i).Item("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, ds_Address_Grd1.Tables(0).Rows(i).Item("ERRORNO"), "VALIDATION", strTmpMsg, "")
                Next
                StrLclRet(0) = "0"

                StrLclRet(1) = strerrmsg
            End If


            If StrLclRet(0) = "0" Then
                StrResult(0) = "0"
            Else
                StrResult(0) = "-1"
            End If

            StrResult(1) = strerrmsg
            ' Element 1 ends as the screen XML rebuilt from dsOM with the messages, not the raw
            ' message text set above.
            StrResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, strerrmsg)


            Return StrResult
        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

#Region "Properties"
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            ' Must be set before either validation function runs, because it is passed to
            ' FuncGetXMLString.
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
