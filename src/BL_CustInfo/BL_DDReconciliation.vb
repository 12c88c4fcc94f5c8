' Checks the branch ID entered on a key-field pop-up screen and reports the outcome in a
' three-slot string array. FnRecValdtn reads the incoming XML using the schema in ScrXmlSchema. It
' checks TBLCONTROL's BrID against the operator's branch and menu from the entity values. On
' failure it builds a V025 message whose parameter is the caption read from ScrXmlCaption, so both
' properties must be set before the call. Slot 0 of the result holds the status code and slot 1
' the message.
Imports System.Xml
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTFunctions
Imports TTDataAccess.FRW
Imports TTDataAccess.FRW.TTDataAccess

Namespace BL_CustInfo
    Public Class BL_DDReconciliation


#Region " Class Variables "

        Private IntResult As Integer
        Private StrRet(2) As String
        Private StrLclRet(2) As String


        Private acctid As String
        Private prdid As String
        Private Brid As String
        Private retval As String
        ''' <summary>
        ''' Stays "-1" while the branch check passes and becomes "0" when it fails. It is reset at
        ''' the start of each FnRecValdtn call.
        ''' </summary>
        Private strretval As String = "-1"
        Private intretval As Integer

        Private dsOM As DataSet
        Private dshdr As DataSet

        Private colParam As Collection
        Private ColnEntVar() As Collection
        'objects initiated
        Private objDAL As New DAL_CustInfo.DAL_DDReconciliation
        Private objthedll As New StrManip
        Private objXMLMsg As New TTXMLMessage.clsXMLMessage
        Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Private strerrmsg As String
        Private strLang As String
        Private StrMsgParam As String
        Private strerrmsg1 As String

        'xml properties declaration
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        Private str As String
#End Region

#Region " Function to validate Key Field Pop Up screen  "

        Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

            Try
                strretval = "-1"
                StrRet = New String(2) {}
                dsOM = New DataSet
                ' Fills ColnEntVar with the entity values (evMnuId, evBrId) and dsOM with the
                ' screen tables. TBLCONTROL needs at least one row, or the next line throws.
                objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

                Brid = CType(dsOM.Tables("TBLCONTROL").Rows(0)("BrID"), String)
                ' An empty BrID skips the check, which leaves strretval at "-1" so the call
                ' reports success.
                If dsOM.Tables("TBLCONTROL").Rows(0)("BrID") <> "" Then
                    Dim objsam As New DAL_SAMCommon
                    Dim strMnuId, strbrid, strTable, strField As String
                    Dim blnret As Boolean

                    strMnuId = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                    strbrid = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
                    strTable = "TBLCONTROL"
                    strField = "BrID"
                    blnret = objsam.FnIsValidBrId(strunqid, Brid, strbrid, strMnuId)
                    If blnret = False Then
                        StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTable, strField)
                        strerrmsg1 = objthedll.FNReadResource("V025", strLang, "MSG")
                        ' The TBLCONTROL.BrID caption fills the parameter in the V025 resource
                        ' text, and FuncAppendMessage adds it to any text already in strerrmsg.
                        Dim strmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strmsg, "")
                        StrLclRet(1) = strerrmsg
                        StrRet(1) = strerrmsg
                        StrLclRet(0) = "0"
                        strretval = "0"
                    End If
                    ' Clears the scratch fields so the next call does not start with this call's
                    ' caption or message text.
                    strTable = ""
                    strField = ""
                    StrMsgParam = ""
                    strerrmsg1 = ""
                End If
                ' StrLclRet is a field that this method only ever sets to "0". Slot 1 is copied
                ' from it only when slot 0 equals 1.
                If StrLclRet(0) = 1 Then
                    StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    ' The string "-1" is converted to the Integer -1.
                    intretval = "-1"
                End If
                ' Example: a failed branch check sets strretval to "0", which falls to the last
                ' branch and gives "0". A passed check with StrLclRet(0) not equal to 1 leaves
                ' both values at -1 and gives "-1".
                If intretval = "-1" And strretval = "-1" Then
                    StrRet(0) = "-1"
                ElseIf intretval = "1" And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If
                Return StrRet
            Catch ex As Exception
                Dim strerrmsg As String = Err.Description
                ' Rethrows the original exception with its stack trace to the caller.
                Throw
            End Try
        End Function

#End Region

#Region " Properties "

        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property

        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

#End Region

    End Class


End Namespace
