' Validates a CUS_tExpenses record for a customer and returns a string array holding a status code
' in element 0 and message text in element 1. The incoming XML message is parsed into a DataSet,
' and the branch id is checked against the operator's branch. The customer id is then checked
' through the DAL, and the DAL field checks run last, with the three outcomes folded into one
' code. Validation messages accumulate in the instance field strerrmsg.
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.DateTime
Imports WELNONO.DAL_CustInfo
Namespace BL_CustInfo
Public Class BL_SrcofExpenses
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_CustInfo.DAL_SrcofExpenses
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Receives each FuncAppendMessage result so messages pile up; FnRecValdtn does not clear it
    ''' before FuncGetXMLString.
    ''' </summary>
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' "-1" while the branch and customer-id checks pass, "0" once either fails; reset on each
    ''' call.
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

            ' Fills ColnEntVar and dsOM with the screen schema; the Rows(0) reads throw, and are
            ' rethrown, if CUS_tCusMst or CUS_tExpenses is missing or empty.
            Call objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Dim Evlangid As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            Brid = dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID")
            Dim pstrColumnName As String
            Dim pstrTableName As String
            CusId = dsOM.Tables("CUS_tExpenses").Rows(0).Item("CusId")
            'validation for brid
            If dsOM.Tables("CUS_tCusMst").Rows(0).Item("BrID") <> "" Then
                ' The menu id and TBLCONTROL are read only when BrID is non-empty, so TBLCONTROL
                ' is required only then.
                Dim evnMnu As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim OprBrid As String = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrID")
                pstrTableName = "CUS_tExpenses"
                pstrColumnName = "BrId"
                ' A False result appends V025 in the user's language, captioned with BrId, and
                ' sets strretval to "0".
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

            If dsOM.Tables("CUS_tExpenses").Rows(0).Item("CusId") <> "" Then
                retval = objDAL.FnCusIdchk(strunqid, CusId)
                ' Any result other than "-1" appends V002, read with "en-US" rather than the
                ' user's language.
                If retval <> "-1" Then
                    Dim str As String
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "CUS_tExpenses", "CusId")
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
            ' The string is converted for the numeric comparison, so a non-numeric value throws.
            ' On 1, the DAL message replaces any V025 or V002 text in StrRet(1).
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If

            ' The result is "-1" if FnchkFlds did not return 1 and neither check failed, "1" if it
            ' returned 1 and neither failed, and otherwise "0". For example, FnCusIdchk returning
            ' a value other than "-1" makes the result "0".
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
