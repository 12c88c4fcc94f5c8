' Parses request XML for the mark-to-market mutual fund screen and returns a string array. Element
' 0 of that array is a status code and element 1 is XML. Every method first parses the incoming
' XML into an entity collection and a DataSet, using the schema held in ScrXmlSchema, so that
' property must be set before any call. FnChkSum passes the control row's checksum and the
' customer ID to the data layer and turns any matching rows into message V091 unless override is
' allowed. The other methods read environment values into instance fields and rebuild the response
' from the parsed data.
Imports THEMEPROCBS.DAL_CustomerInfo
Imports System.xml
Namespace BL_CustInfo
Public Class ClsBL_MarkToMarketOfMutualFund
    Dim objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objDAL As New WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
    Dim P_CnStr As String
    ''' <summary>
    ''' Schema passed to every XML parse in this class; it is only assigned through the ScrXmlSchema
    ''' property.
    ''' </summary>
    Dim _ScrXmlSchema As String
    Dim P_strType As String
    Dim ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Message buffer handed to each parse and extended by FuncAppendMessage; the class never
    ''' clears it itself, so all calls on one instance share it.
    ''' </summary>
    Dim strerrmsg As String
    Dim objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim mode As String
    Dim ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Dim strlang As String
    Dim objdalcom As New WELNONO.CUS.DAL.clsDAL_CusComFunctions
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    '--- Caption property in  XML
    Private _ScrXmlCaption As String
    Dim strCrtdDtTime As String

#Region "PROPERTIES DECLARATION"

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get

        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set

    End Property

#End Region

#Region "Foreign Key Validation"
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim ColnEntVar() As Collection

        Try
            Dim dsxml As New DataSet
            Dim strcusid As String
            Dim stracctid As String
            Dim Application As String
            Dim strerror As Integer
            Dim lngserialno As String
            Dim strretval As String
            Dim strReturnStr(2) As String
            Dim strRetArray(2) As String


            ' Fills ColnEntVar and dsxml from strxml; every value read below comes from these two.
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)

            ' Environment values go into instance fields, overwriting whatever an earlier call on
            ' this instance left there.
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")

            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            If strRetArray(0) = "0" Then
                strRetArray(0) = "0"
            Else
                strRetArray(0) = "-1"
            End If

            ' The response is rebuilt from the same entity collection and DataSet together with
            ' any messages now held in strerrmsg.
            strRetArray(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return strRetArray

        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

#Region "Check Exists"

    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()

        Dim ColnEntVar() As Collection

        Try
            Dim dsxml As New DataSet
            Dim strbenefit As String
            Dim SAccount As String
            Dim strFundCode As String
            Dim strerror As Integer
            Dim lngserialno As String
            Dim strretval As String
            Dim strReturnStr(2) As String
            Dim strRetArray(2) As String


            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)

            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            ' Requires a TBLCONTROL table with at least one row and a FundCode column; otherwise
            ' the exception reaches the Catch and is rethrown unchanged.
            strFundCode = CStr(dsxml.Tables("TBLCONTROL").Rows(0).Item("FundCode"))

            If strRetArray(0) = "0" Then
                strRetArray(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strRetArray(1) = strerrmsg
                strRetArray(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            End If

            If strRetArray(0) = "0" Then
                strReturnStr(0) = "0"
            Else
                strReturnStr(0) = "-1"
            End If

            strReturnStr(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return strReturnStr
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Check Sum"
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Dim ColnEntVar() As Collection
        Dim DsMfundDetails As New DataSet
        Dim dsresult As New DataSet
        Dim strChkSum As String
        Dim strChkSumRet(2) As String
        Dim strArray(2) As String
        Try
            objxml.FuncGetXMLString(strxml, ColnEntVar, DsMfundDetails, strerrmsg, _ScrXmlSchema)

            ' Requires a TBLCONTROL row with a CheckSum column; a missing table, row or column
            ' raises an exception that is rethrown.
            strChkSum = CStr(DsMfundDetails.Tables("TBLCONTROL").Rows(0).Item("CheckSum"))

            ' The data layer's element 1, when not empty, is XML of the rows it found for this
            ' checksum and customer.
            strChkSumRet = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strChkSum, cusid)

            If strChkSumRet(1) <> "" Then
                dsresult = ObjTTdll.FnXMLToDS(strChkSumRet(1), "")
                ' Example: element 1 parses to one table with two rows and AllowOverride is False.
                ' The result is "0", V091 is appended and element 1 is replaced by the response
                ' XML. If that table has no rows, or there is no table, the result is "-1".
                If AllowOverride = False Then
                    If dsresult.Tables.Count > 0 Then
                        If dsresult.Tables(0).Rows.Count > 0 Then
                            strChkSumRet(0) = "0"
                            ' The V091 text is always read for en-US, whatever the user's
                            ' language.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            strChkSumRet(1) = strerrmsg
                            strChkSumRet(1) = objxml.FuncSetXMLString(ColnEntVar, DsMfundDetails, strerrmsg)
                        Else
                            strChkSumRet(0) = "-1"
                        End If
                    Else
                        strChkSumRet(0) = "-1"
                    End If
                ElseIf AllowOverride = True Then
                    ' With override allowed, the data layer's array is returned as it came, so
                    ' element 0 keeps the code it set and element 1 keeps its row XML.
                    Return strChkSumRet
                End If
            Else
                ' An empty element 1 is treated as no match and reported as "-1".
                strChkSumRet(0) = "-1"
            End If

            Return strChkSumRet
        Catch ex As Exception
            Throw
        End Try


    End Function

#End Region

#Region "PROPERTIES DECLARATION"

    ''' <summary>
    ''' Caption XML for the screen, held for callers through this property.
    ''' </summary>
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
