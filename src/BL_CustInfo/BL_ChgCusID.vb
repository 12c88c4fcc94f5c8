' Checks the customer ID and then the member ID of a modified customer record against the data
' layer. It first turns the screen XML into a dataset and the entry-variable collection. The
' member ID is looked up only when the customer ID check leaves the status at "-1", so each call
' adds at most one V002 message. The message joins the field caption, taken from the ScrXmlCaption
' XML, with the V002 resource text in the user's browser language, so ScrXmlCaption needs to be
' set before the call.
Imports System.Data
Imports System.String
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage

Namespace BL_CustInfo
    Public Class BL_ChgCusID

        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        ''' <summary>
        ''' strLclRet starts as a three-slot array but is replaced by whatever array the data layer
        ''' returns, so after a lookup its length depends on that call.
        ''' </summary>
        Dim strLclRet(2), strErrMsg, StrMsgParam, StrMsgRepl, strlang As String
        Dim strModBrID, strModCusID, strModMemID As String
        Dim ds As New DataSet
        Dim ColnEntVar As Collection()
        Private objDAL As New DAL_ChgCusID
        Private objXMLMsg As New clsXMLMessage
        Dim objBSyGen As New clsTHEMEPROCBSGEN
        Dim objTDll As New StrManip

        Public Function FnModifiedFieldValdtion(ByVal strUnqID As String, ByVal strXml As String) As String()
            Try
                ''---- Retvl Code = -1 Successful Processing with no Error.   0 Problem in Processing  1 Succ Proce with Error Msg 
                strLclRet(0) = "-1"
                objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg, "")
                strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                ' Only the first row of CUS_tCusMst is read; a missing table or row, or a DBNull
                ' in these columns, raises an exception that the Catch rethrows.
                strModBrID = ds.Tables("CUS_tCusMst").Rows(0).Item("BrId_CUS_tCusMst")
                strModCusID = ds.Tables("CUS_tCusMst").Rows(0).Item("CusID_CUS_tCusMst")
                strModMemID = ds.Tables("CUS_tCusMst").Rows(0).Item("MemId")

                If strModCusID <> "" Then
                    ' Only a returned status of "0" adds a message. Any other code stays in
                    ' strLclRet(0), and unless it is "-1" it also skips the member ID check below.
                    strLclRet = objDAL.FnGetDetByCusID(strUnqID, strModBrID, strModCusID)
                    If strLclRet(0) = "0" Then
                        StrMsgParam = FnReadCaption(_ScrXmlCaption, "CUS_tCusMst", "CusID_CUS_tCusMst")
                        StrMsgRepl = FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V002", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", StrMsgRepl, "")
                        ' Slot 1 carries the accumulated message XML back to the caller alongside
                        ' status "0".
                        strLclRet(1) = strErrMsg
                        strLclRet(0) = "0"
                    End If
                End If
                If strLclRet(0) = "-1" Then
                    If strModMemID <> "" Then
                        strLclRet = objDAL.FnGetDetByMemID(strUnqID, strModBrID, strModMemID)
                        If strLclRet(0) = "0" Then
                            StrMsgParam = FnReadCaption(_ScrXmlCaption, "CUS_tCusMst", "MemId")
                            StrMsgRepl = FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V002", strlang, "MSG"))
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", StrMsgRepl, "")
                            strLclRet(1) = strErrMsg
                            strLclRet(0) = "0"
                        End If
                    End If
                End If
                Return strLclRet
            Catch ex As Exception
                Throw
            End Try
        End Function


        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal strScrXmlCaption As String)
                _ScrXmlCaption = strScrXmlCaption
            End Set
        End Property

        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal strScrXmlSchema As String)
                _ScrXmlSchema = strScrXmlSchema
            End Set
        End Property
    End Class
End Namespace
