' Business-layer checks for a branch-detail screen. Each public method parses the request XML with
' the screen schema into an entity collection and a DataSet, and reads its values from the first
' TBLCONTROL row. Each answers with a string array whose slot 0 is a status and slot 1 the
' response XML, rebuilt from the same collection and DataSet plus the accumulated message text.
' FnChkSum is the only method that calls a data-layer function with request data: it passes the
' request's checksum to the customer-master DAL and turns any exception rows it returns into a
' V091 message unless an override is allowed. Header values read from the request are kept in
' fields, so a later call overwrites them.
Imports WELNONO.Broker.BR
Imports WELNONO.DAL_CustInfo
Imports WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONO.CUS.DAL
Imports WELNONO.DAL_SAMCommon


Namespace BL_CustInfo
    Public Class BL_BranchDetl
        Private objErr As New ErrorHandler 'Error Reporting
        Private objDAL As New clsDAL_CustomerMaster
        Private P_CnStr As String 'Connection String 
        ''' <summary>
        ''' Schema passed to FuncGetXMLString by every method here when the request XML is parsed.
        ''' </summary>
        Private _ScrXmlSchema As String 'XML Schema
        Private P_strType As String
        Private ObjWELNONO As New clsWELNONO
        Private objxml As New clsXMLMessage
        ''' <summary>
        ''' Message text shared by all three methods. It is handed to FuncGetXMLString, added to by
        ''' FuncAppendMessage and folded into the response XML by FuncSetXMLString.
        ''' </summary>
        Private strerrmsg As String
        Private objWELNONOGEN As New clsWELNONOGEN
        Private strScreen As String
        Private strcrtdby As String
        Private strcrtddt As String
        Private intResult As Integer
        Private struniqueid As String
        ''' <summary>
        ''' Operation tag from the request header (evOprtnTag). FnKeyvaldtn reads branch ids only
        ''' when it is N, M or V.
        ''' </summary>
        Private mode As String
        Private ObjTTdll As New StrManip
        Private strlang As String
        Private objdalcom As New clsDAL_CusComFunctions
        Private dsxml As DataSet
        Private strscreenxml As String
        Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property
        Dim intA As Integer
        ''' <summary>
        ''' Reads the request header and, for modes N, M and V, the branch ids. No check is made, so the
        ''' status is always "-1".
        ''' </summary>
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            Try

                Dim colParam As Collection
                Dim ColnEntVar() As Collection
                Dim ds As New DataSet
                Dim strState As String
                Dim strCountry As String
                Dim strErrMessage As String
                Dim ErrMsg() As String
                Dim intRow As Integer
                Dim strBrId As String
                Dim strpgmtyp As String
                Dim strXMLSETSuggestions As String
                Dim strRes(2) As String
                Dim strxmlSetSuggestionForCity As String

                ReDim ErrMsg(2)
                ReDim strRes(2)

                ' Fills ColnEntVar and ds from the request. The header values below are read from
                ' ColnEntVar and the row data from ds.
                objxml.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
                strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                ' struniqueid is passed ByVal, so these assignments stay local. The second one,
                ' built from screen, user and login date, replaces the first.
                struniqueid = strScreen & strcrtdby & strCrtdDtTime
                strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                struniqueid = strScreen & strcrtdby & strcrtddt
                mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

                ' Branch ids are read only for modes N, M and V. intRow is never assigned, so the
                ' row read is always the first row, index 0.
                If mode = "N" Or mode = "M" Or mode = "V" Then
                    ' A missing TBLCONTROL table, an empty table, or a DBNull in BrID or OprBrId
                    ' throws here, and the Catch rethrows it to the caller.
                    strBrId = ds.Tables("TBLCONTROL").Rows(intRow).Item("BrID")
                    Dim objSAMCommon As New DAL_SAMCommon
                    Dim OprBrId As String
                    OprBrId = ds.Tables("TBLCONTROL").Rows(intRow).Item("OprBrId")
                    strErrMessage = ""
                    strpgmtyp = ""
                    strXMLSETSuggestions = ""
                    strxmlSetSuggestionForCity = ""
                End If

                ' ErrMsg was just sized to three slots, so its Length is 3 and this test takes the
                ' Else branch.
                If ErrMsg.Length = 0 Then
                    ErrMsg(0) = "0"
                Else
                    ErrMsg(0) = "-1"
                End If
                ' Slot 1 is the response XML rebuilt from the parsed collection and DataSet with
                ' the current strerrmsg.
                ErrMsg(1) = objxml.FuncSetXMLString(ColnEntVar, ds, strerrmsg)

                Return ErrMsg
            Catch
                Throw
            End Try
        End Function
        ''' <summary>
        ''' Reads BrID, PrdID and AccountID from the request. No lookup is made, so the status is
        ''' always "-1".
        ''' </summary>
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
            Try

                Dim colParam As Collection
                Dim ColnEntVar() As Collection
                Dim ds As New DataSet
                Dim strState As String
                Dim strCountry As String
                Dim strErrMessage As String
                Dim ErrMsg() As String
                Dim intRow As Integer
                Dim strBrId As String
                Dim strpgmtyp As String
                Dim strXMLSETSuggestions As String
                Dim strRes(2) As String
                Dim strxmlSetSuggestionForCity As String


                ReDim ErrMsg(2)
                ReDim strRes(2)

                objxml.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
                strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

                ' As in FnKeyvaldtn, only the first row is read. A missing table or row, or a
                ' DBNull in any of the three columns, throws.
                strBrId = ds.Tables("TBLCONTROL").Rows(intRow).Item("BrID")
                Dim prdcode As String = ds.Tables("TBLCONTROL").Rows(intRow).Item("PrdID")
                Dim acc As String = ds.Tables("TBLCONTROL").Rows(intRow).Item("AccountID")
                ' After ReDim, ErrMsg(0) is Nothing. In VB, Nothing equals "" but not "0", so this
                ' V017 block is skipped.
                If ErrMsg(0) = "0" Then

                    ErrMsg(0) = "0"
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                    ErrMsg(1) = strerrmsg
                    ErrMsg(1) = objxml.FuncSetXMLString(ColnEntVar, ds, strerrmsg)

                End If
                ' strRes(0) follows ErrMsg(0): "0" only when ErrMsg(0) is exactly "0", and "-1" for any
                ' other value, including Nothing.
                If ErrMsg(0) = "0" Then
                    strRes(0) = "0"
                Else
                    strRes(0) = "-1"
                End If

                ' Rebuilds the response XML with whatever strerrmsg now holds.
                strRes(1) = objxml.FuncSetXMLString(ColnEntVar, ds, strerrmsg)

                Return strRes
            Catch
                Throw
            End Try
        End Function
        ''' <summary>
        ''' Returns the DAL's array with slot 0 set to "0" when the checksum lookup reports
        ''' exception rows and no override is allowed, and "-1" otherwise. With AllowOverride True
        ''' and a non-empty slot 1, the DAL's array comes back untouched.
        ''' </summary>
        Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
            Try
                Dim colParam As Collection
                Dim ColnEntVar() As Collection
                Dim dsxml As New DataSet
                Dim dsexcep As New DataSet
                Dim strState As String
                Dim strCountry As String
                Dim strErrMessage As String
                Dim ErrMsg() As String
                Dim intRow As Integer
                Dim strBrId As String
                Dim strpgmtyp As String
                Dim strXMLSETSuggestions As String
                Dim strRes(2) As String
                Dim ChkSumVer As String
                Dim strxmlSetSuggestionForCity As String

                ReDim ErrMsg(2)
                ReDim strRes(2)

                objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)
                ' Only the first TBLCONTROL row's CheckSum is used. It goes to
                ' FuncCUS_sSelCheckSum with the caller's unique id and customer id, and the DAL's
                ' array replaces the three-slot one from ReDim.
                ChkSumVer = dsxml.Tables("TBLCONTROL").Rows(0).Item("CheckSum")
                ErrMsg = objDAL.FuncCUS_sSelCheckSum(strUniqueid, ChkSumVer, cusid)
                ' Slot 1 from the DAL is read as exception XML. Nothing counts as equal to "" in
                ' VB, so a null slot takes the final Else and gives "-1".
                If ErrMsg(1) <> "" Then
                    dsexcep = ObjTTdll.FnXMLToDS(ErrMsg(1), "")
                    If AllowOverride = False Then
                        ' Example: the exception XML parses to one table with two rows and
                        ' AllowOverride is False, so slot 0 becomes "0" and slot 1 the response
                        ' XML carrying V091. Zero tables or zero rows give "-1", with slot 1 left
                        ' as the DAL's XML.
                        If dsexcep.Tables.Count > 0 Then
                            If dsexcep.Tables(0).Rows.Count > 0 Then
                                ErrMsg(0) = "0"
                                ' The V091 text is read in en-US, not in the user's language.
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                                ErrMsg(1) = strerrmsg
                                ErrMsg(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
                            Else
                                ErrMsg(0) = "-1"
                            End If
                        Else
                            ErrMsg(0) = "-1"
                        End If
                    Else
                        ' On this branch AllowOverride is True, so the DAL's array is returned as
                        ' it came and its slot 0 is whatever the DAL set.
                        If AllowOverride = True Then
                            Return ErrMsg
                        End If
                        ErrMsg(0) = "-1"
                    End If
                Else
                    ErrMsg(0) = "-1"
                End If
                Return ErrMsg
            Catch
                Throw
            End Try
        End Function
        Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal Value As String)
                _ScrXmlCaption = Value
            End Set
        End Property

        Private _ScrXmlCaption As String     'XML Caption
        Private strCrtdDtTime As String
    End Class
End Namespace
