' Validates a customer-director account link in two variants. FnRecValdtn parses the request XML,
' checks by name lookups that the branch and customer exist, merges the FnchkFlds check and
' returns a status with the rebuilt XML. FnRecoValdtn checks IDs only when BrID and CusID are
' non-empty, always builds its messages in en-US, and returns raw message text instead of XML.
' Both read the first row of SAM_tCustDirectorAcctLink and share the instance fields holding
' parsed data, messages and flags.
Imports System.String
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports TTDataAccess.frw

Namespace CUS.BL
    ''' <summary>
    ''' Checks for a director's account link: the branch and the customer must exist before the
    ''' record is saved. StrRet, strerrmsg, IntResult and strretval live on the instance and are
    ''' reset at the start of each validation.
    ''' </summary>
    Public Class clsBL_CusDirDet

        ''' <summary>
        ''' FnRecValdtn replaces this default with the browser language from the envelope;
        ''' FnRecoValdtn never reads it.
        ''' </summary>
        Dim strLang As String = "en-US"
        Dim IntResult As Integer = -1
        ''' <summary>
        ''' FnRecValdtn fills and returns this same array on every call, so a caller keeping an
        ''' earlier result sees it change; FnRecoValdtn allocates a fresh one.
        ''' </summary>
        Dim StrRet(2) As String
        ''' <summary>
        ''' Replaced by the array FnchkFlds returns; an element 0 of "1" is the DAL's flag on the
        ''' record.
        ''' </summary>
        Dim StrLclRet(2) As String
        Dim dsOM As DataSet
        Dim colParam As Collection
        Dim ColnEntVar() As Collection
        Dim _ScrXmlCaption As String
        Dim objXMLMsg As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim strerrmsg, _ScrXmlSchema, str, strAssgnMsg, acctid, CusID, Brid, retval, stroprtn As String
        Dim StrMsgParam As String
        Dim strerrmsg1 As String
        ''' <summary>
        ''' strretval and IntResult start at -1, meaning passed. The checks below only ever set them
        ''' to 0; each validation sets its own back to -1 first.
        ''' </summary>
        Dim strretval As String = "-1"
        Dim intretval As Integer
        Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Dim objBLVldn As New clsDALBusnValidation
        Dim objTDll As New StrManip
        Dim objDAL As New clsDAL_CusDirDet
        Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        ''' <summary>
        ''' Element 0 is "-1" when all checks pass, "1" when only FnchkFlds flags the record, and
        ''' "0" when the branch or customer is missing. Element 1 is the rebuilt XML.
        ''' </summary>
        Public Function FnRecValdtn(ByVal StrUnqID As String, ByVal XMLmsg As String) As String()

            Try
                Dim Outval As Object
                dsOM = New DataSet
                ' Option Strict is off here, so "-1" becomes the integer -1; IntResult is reset
                ' too, so an earlier failure does not carry over.
                intretval = "-1"
                IntResult = -1
                Dim Rstos As New DataSet

                objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
                strLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                stroprtn = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
                ' Needs a SAM_tDirectorDetl table with a row in the parsed DataSet; otherwise this
                ' read throws before any check runs.
                Outval = dsOM.Tables("SAM_tDirectorDetl").Rows(0).Item("DirectorID")

                ' An empty result, or Nothing, which VB compares equal to an empty string, means
                ' the branch is not found and V012 is appended; CType throws on a DBNull BrID.
                If objDAL.Fn_sSelBrName(StrUnqID, CType(dsOM.Tables("SAM_tCustDirectorAcctLink").Rows(0).Item("BrID"), String)) = "" Then
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                    IntResult = "0"
                    StrRet(1) = strerrmsg
                End If
                Brid = dsOM.Tables("SAM_tCustDirectorAcctLink").Rows(0).Item("BrID")

                ' A missing customer appends V002 with the CusID caption from ScrXmlCaption
                ' inserted as its parameter.
                If objDAL.Fn_sSelCustName(StrUnqID, CType(dsOM.Tables("SAM_tCustDirectorAcctLink").Rows(0).Item("CusID"), String)) = "" Then
                    IntResult = "0"
                    StrMsgParam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tCustDirectorAcctLink", "CusID")
                    strAssgnMsg = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V002", strLang, "MSG"))
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strAssgnMsg, "")
                    StrRet(1) = strerrmsg
                End If
                CusID = dsOM.Tables("SAM_tCustDirectorAcctLink").Rows(0).Item("CusID")

                ' Runs even when the checks above failed, with the raw BrID and CusID.
                StrLclRet = objDAL.FnchkFlds(StrUnqID, Brid, CusID)
                If StrLclRet(0) = "1" Then
                    StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    intretval = "-1"
                End If
                ' Example: the branch is found, the customer is missing and FnchkFlds returns
                ' "1". IntResult is then 0, so element 0 is "0", and the missing link outranks the
                ' DAL flag.
                If (intretval = "-1" And IntResult = -1) Then
                    StrRet(0) = "-1"
                ElseIf (intretval = "1" And IntResult = -1) Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If
                ' Element 1 becomes the request rebuilt with every appended message, replacing any
                ' text set above.
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, strerrmsg)
                Return StrRet
            Catch ex As Exception
                ' The exception is rethrown unchanged to the caller.
                Dim objException As String = Err.Description
                Throw
            Finally

            End Try

        End Function

        ''' <summary>
        ''' Resets strretval and allocates a new result array, but not StrLclRet or intretval, which
        ''' FnchkFlds later overwrites.
        ''' </summary>
        Public Function FnRecoValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

            Try
                Dim outval As Object
                Dim Rstos As DataSet
                dsOM = New DataSet
                strretval = "-1"
                StrRet = New String(2) {}
                objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
                Brid = dsOM.Tables("SAM_tCustDirectorAcctLink").Rows(0).Item("BrID")
                CusID = dsOM.Tables("SAM_tCustDirectorAcctLink").Rows(0).Item("CusID")
                ' An empty BrID skips the branch check, so it cannot fail this validation; any
                ' FnBrIDchk answer other than "-1" counts as not found.
                If dsOM.Tables("SAM_tCustDirectorAcctLink").Rows(0).Item("BrID") <> "" Then
                    retval = objDAL.FnBrIDchk(strunqid, Brid)
                    If retval <> "-1" Then
                        StrMsgParam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tCustDirectorAcctLink", "BrID")
                        ' The message text is always read in en-US here, whatever the user's
                        ' language.
                        strerrmsg1 = objTDll.FNReadResource("V002", "en-US", "MSG")
                        Dim strparam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strparam, "")
                        ' StrLclRet is replaced by FnchkFlds below, so only strretval and
                        ' StrRet(1) carry this failure forward.
                        StrLclRet(1) = strerrmsg
                        StrRet(1) = strerrmsg
                        StrLclRet(0) = "0"
                        strretval = "0"
                    End If
                End If
                ' Same rule for the customer: skipped when CusID is empty, failed on any answer
                ' other than "-1", with the CusId caption inserted.
                If dsOM.Tables("SAM_tCustDirectorAcctLink").Rows(0).Item("CusID") <> "" Then
                    retval = objDAL.FnCusIdchk(strunqid, CusID)
                    If retval <> "-1" Then
                        StrMsgParam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tCustDirectorAcctLink", "CusId")
                        strerrmsg1 = objTDll.FNReadResource("V002", "en-US", "MSG")
                        Dim StrParam = THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrParam, "")
                        StrLclRet(1) = strerrmsg
                        StrRet(1) = strerrmsg
                        StrLclRet(0) = "0"
                        strretval = "0"
                    End If
                End If
                StrLclRet = objDAL.FnchkFlds(strunqid, Brid, CusID)
                ' The string is compared with the number 1, so it is converted to a number first;
                ' a non-numeric value throws to the caller.
                If StrLclRet(0) = 1 Then
                    StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    intretval = "-1"
                End If
                ' Example: both IDs found and FnchkFlds returns element 0 "-1"; the result is
                ' {"-1", Nothing, Nothing}, because StrRet was freshly made and nothing set
                ' element 1.
                If (intretval = "-1" And strretval = "-1") Then
                    StrRet(0) = "-1"
                ElseIf (intretval = "1" And strretval = "-1") Then
                    StrRet(0) = "1"
                Else
                    ' On failure, element 1 is the messages of the failed checks.
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                End If
                Return StrRet
            Catch ex As Exception
                Dim objException As String = Err.Description
                Throw
            Finally

            End Try

        End Function

        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property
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
