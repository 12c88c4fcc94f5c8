' Validates a share-account record from screen XML. Each method parses the XML into a DataSet with
' FuncGetXMLString, checks values from the first CUS_tShrAcctMst row through
' DAL_ShareAccountInstance, and returns a string array with a status in element 0 and message text
' or XML in element 1. A failed check reads a field caption, fills the V002 resource text with it
' and appends the result to strerrmsg through FuncAppendMessage. The parsed DataSet, the entity
' variables and the message text are instance fields that both methods share.
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports WELNONO.CUS.ValClass
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.DAL_THEMEPROCBS

Namespace BL_CustInfo
''' <summary>
''' Validates share-account submissions. FnRecValdtn starts each call with a new StrRet and
''' strretval "-1", so one call's failure does not carry into the next.
''' </summary>
Public Class BL_ShareAccountInstance
    Private IntResult As Integer
    Private StrRet(2), StrLclRet(2) As String
    Private dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    ''' <summary>
    ''' Supplies the branch, customer and field checks for FnRecValdtn and the account-type check
    ''' for FnRecordValidation.
    ''' </summary>
    Private objDAL As New DAL_ShareAccountInstance
    Private objXMLMsg As New clsXMLMessage
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' Set to "-1" at the start of each FnRecValdtn call; a failed ID check sets it to "0".
    ''' </summary>
    Private strretval As String = "-1"
    Private intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objthedll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
#Region "Record  Validation"
    ''' <summary>
    ''' Folds three checks into StrRet(0). The value is "0" if the branch or customer check failed,
    ''' "1" if neither failed and FnchkFlds reported 1, and "-1" otherwise.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            strretval = "-1"
            StrRet = New String(2) {}
            dsOM = New DataSet()
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            ' Rows(0) needs at least one row in the table; with none, the exception reaches the
            ' Catch and is rethrown to the caller.
            Brid = dsOM.Tables("CUS_tShrAcctMst").Rows(0).Item("BrID")
            CusId = dsOM.Tables("CUS_tShrAcctMst").Rows(0).Item("CusId")

            ' An empty branch skips the database check, so only a supplied branch can fail.
            If dsOM.Tables("CUS_tShrAcctMst").Rows(0).Item("BrID") <> "" Then
                retval = objDAL.FnBrIDchk(strunqid, Brid)
                ' Any return other than "-1" counts as a failed branch; both "0" and "1" add the
                ' V002 message and set strretval to "0".
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tShrAcctMst", "BrId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim param As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", param, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If

            ' Both ID checks can fail in one call, and each appends its own message to strerrmsg.
            If dsOM.Tables("CUS_tShrAcctMst").Rows(0).Item("CusId") <> "" Then
                retval = objDAL.FnCusIdchk(strunqid, CusId)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tShrAcctMst", "CusId")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim param As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", param, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If

            ' FnchkFlds runs even when an ID was empty or already failed. Its array replaces
            ' StrLclRet, so the status below learns of ID failures only through strretval.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, CusId)

            ' The comparison is numeric, so a first element of "1" sets intretval to 1 and makes
            ' the FnchkFlds text StrRet(1).
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If


            ' Worked cases: both IDs pass and FnchkFlds gives "1" → "1"; both pass and it gives
            ' anything else → "-1"; the customer ID fails → "0", whatever FnchkFlds returned.
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet

        Catch objException As Exception
            ' The description is kept in the str field, and Throw without an argument rethrows the
            ' same exception with its stack trace.
            str = Err.Description
            Throw
        End Try

    End Function
#End Region

#Region "Grid level Validation"
    ''' <summary>
    ''' Checks the account type and returns "0" in element 0 when it is rejected, "-1" otherwise.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Dim dsOrgMsg As DataSet
        Dim intA As Int32
        Dim intB As Integer
        Dim strBrId As String
        Dim Column As String, TableN As String
        Dim strLang As String
        Dim strLclErrMsg As String, retVal As String
        Dim TValue As String, KeyField As String
        Dim arrRet() As String
        Dim arrRetVal As String()
        Dim strDesc As String, strAcType As String, strSchId As String, trnCode As String, GLCode As String, BLCode As String, SLCode As String
        Dim str As String
        Dim CboLovField As String, CboLovValue As String, CboLovGL As String
        Dim CboLovTableName As String
        Dim brCode As String
        Dim strEvent As String
        Dim branch As String
        Dim TableName As String
        Dim listBox, strListbox As String

        Try

            dsOrgMsg = New DataSet
            arrRetVal = New String(2) {}
            arrRet = New String(2) {}

            'Convert XML to DataSet

            retVal = objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsOrgMsg, strerrmsg, _ScrXmlSchema)

            strLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            TableName = ""
            CboLovField = ""
            strerrmsg1 = ""
            TableN = "CUS_tShrAcctMst"

            'Validations for fields

            'ACType
            Column = "AcType"
            strAcType = dsOrgMsg.Tables("CUS_tShrAcctMst").Rows(0).Item("AcType")
            ' An empty account type skips the check; arrRetVal then keeps its unset elements,
            ' which VB compares as "", so the result is "-1".
            If strAcType <> "" Then
                arrRetVal = objDAL.FnIsValidAcTypes(strunqid, strAcType)
                If arrRetVal(0) = "0" Then
                    'If Validations fail prepare Error MSG

                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, TableN, Column)
                    strerrmsg1 = objthedll.FNReadResource("V002", strLang, "MSG")
                    Dim param As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", param, "")
                End If
            End If


            If arrRetVal(0) = "0" Then
                arrRet(0) = "0"
            Else
                arrRet(0) = "-1"
            End If
            arrRet(1) = strerrmsg
            ' Element 1 ends up as the FuncSetXMLString result built from the entity variables,
            ' the DataSet and strerrmsg, replacing the value set just before.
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
    ''' Caption source for FnReadCaption, which names the failing field in each message.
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
