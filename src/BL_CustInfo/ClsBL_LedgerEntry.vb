' Runs checks for a ledger entry screen. Each check takes the screen XML and returns a string
' array with a status in slot 0 and XML in slot 1. Every method first parses the XML with
' ScrXmlSchema into a parameter collection and a DataSet. FnKeyvaldtn and FnChkExists copy header
' values such as menu, user, dates, language and operation tag into instance fields, then return
' the rebuilt screen XML. FnChkSum sends the TBLCONTROL checksum and a customer ID to the data
' layer. Unless an override is allowed, any returned record is reported with V091.
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONO.DAL_CustInfo
Imports WELNONOFRW.FRW

Namespace BL_CustInfo
''' <summary>
''' In the arrays built here, slot 0 is "0" or "-1" and slot 1 carries XML. The exception is
''' FnChkSum with AllowOverride, which passes the data layer's array through unchanged.
''' </summary>
Public Class ClsBL_LedgerEntry
    Private objErr As New TTErrorHandler.ErrorHandler
    Private objDAL As New clsDAL_CustomerMaster
    Private P_CnStr As String
    Private _ScrXmlSchema As String
    Private P_strType As String
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objxml As New TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Shared by all methods. Each FuncAppendMessage call builds on its current value, and
    ''' FuncSetXMLString writes it into the returned XML.
    ''' </summary>
    Private strerrmsg As String
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim mode As String
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim strlang As String
    Dim objdalcom As New WELNONO.CUS.DAL.clsDAL_CusComFunctions
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    Private _ScrXmlCaption As String
    Private strCrtdDtTime As String

    ''' <summary>
    ''' Must be set before any method runs, because every parse passes it to FuncGetXMLString.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Public Function FnKeyvaldtn(ByVal struniqueid As String,
                                  ByVal strxml As String) As String()
        Dim colParam() As Collection
        Dim dsxml As DataSet
        dsxml = New DataSet
        Dim strCusID As String
        Dim strRet(2) As String
        Dim StrLclRet(2) As String
        Dim Result As Integer
        Dim ctrldcd As String
        Dim ShrtDesc As String
        Dim MsgParam As String
        Dim StrEntityId As String
        Dim StrMsg As String
        Dim strRet1 As String
        Dim ErrMsg As String

        Try
            ' Fills colParam and dsxml from the XML. The same pair is later handed to
            ' FuncSetXMLString to rebuild the reply.
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, _ScrXmlSchema)

            ' Header values are read from the entity collection by key and kept in instance
            ' fields, so each later call on the same object overwrites them.
            strScreen = objWELNONOGEN.FnRtnEntColValue(colParam, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colParam, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colParam, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colParam, "evOprtnTag")
            ' StrLclRet is newly allocated, so slot 0 holds Nothing. VB compares Nothing as an
            ' empty string, so this test is false and the status comes out as "-1".
            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            ' Slot 1 is the screen XML rebuilt from the parsed collection and DataSet, with
            ' strerrmsg attached.
            StrLclRet(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)

            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnChkExists(ByVal strUniqueid As String,
                                           ByVal strxml As String) As String()
        Dim colParam() As Collection
        Dim dsxml As DataSet
        dsxml = New DataSet
        Dim strCusID As String
        Dim strRet(2) As String
        Dim StrLclRet(2) As String
        Dim Result As Integer
        Dim ctrldcd As String
        Dim ShrtDesc As String
        Dim MsgParam As String
        Dim StrEntityId As String
        Dim StrMsg As String
        Dim strRet1 As String
        Dim ErrMsg As String
        Dim strLedgerCode As String
        Try
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, _ScrXmlSchema)

            strScreen = objWELNONOGEN.FnRtnEntColValue(colParam, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colParam, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colParam, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colParam, "evOprtnTag")

            ' Needs a TBLCONTROL table with at least one row and a LedgerCode column. Otherwise
            ' the lookup throws and the Catch rethrows it to the caller.
            strLedgerCode = dsxml.Tables("TBLCONTROL").Rows(0)("LedgerCode")

            If strRet(0) = "0" Then
                strRet(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strRet(1) = strerrmsg
                strRet(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)
            End If

            ' Maps "0" to "0", and every other value, including Nothing, to "-1".
            Select Case strRet(0)
                Case "0"
                    StrLclRet(0) = "0"
                Case Else
                    StrLclRet(0) = "-1"
            End Select

            StrLclRet(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)

            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnChkSum(ByVal strUniqueid As String,
                             ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Dim colParam() As Collection
        Dim dsxml As DataSet
        Dim dsChkSum As DataSet
        dsxml = New DataSet
        dsChkSum = New DataSet
        Dim strCusID As String
        Dim strRet(2) As String
        Dim StrLclRet(2) As String
        Dim Result As Integer
        Dim chksum As String
        Dim ShrtDesc As String
        Dim MsgParam As String
        Dim StrEntityId As String
        Dim StrMsg As String
        Dim strRet1 As String
        Dim ErrMsg As String
        Try
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, _ScrXmlSchema)
            ' Needs TBLCONTROL row 0 to hold CheckSum. A missing table, row or column throws.
            chksum = dsxml.Tables("TBLCONTROL").Rows(0)("CheckSum")
            ' The data layer's array replaces strRet, and its slot 1 is read as XML of records
            ' matching the unique ID, checksum and customer ID.
            strRet = objDAL.FuncCUS_sSelCheckSum(strUniqueid, chksum, cusid)
            ' Nothing compares equal to "" in VB, so an unset slot 1 also leads to status "-1".
            If strRet(1) <> "" Then
                dsChkSum = ObjTTdll.FnXMLToDS(strRet(1), "")
                ' Without override, one or more rows in the first table give status "0" with V091,
                ' and no tables or no rows give "-1". Example: the data layer returns XML with one
                ' row and AllowOverride is False, so the caller gets "0" plus screen XML carrying
                ' V091.
                If Not AllowOverride Then
                    If dsChkSum.Tables.Count > 0 Then
                        If dsChkSum.Tables(0).Rows.Count > 0 Then
                            strRet(0) = "0"
                            ' The V091 text is read for "en-US" whatever the user's language,
                            ' since this method never reads evUsrBrwLang.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            strRet(1) = strerrmsg
                            ' Slot 1 first takes the message text, then is replaced by the screen
                            ' XML that embeds it.
                            strRet(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)
                        Else
                            ' In this "-1" case slot 1 still holds the data layer's record XML,
                            ' not screen XML.
                            strRet(0) = "-1"
                        End If
                    Else
                        strRet(0) = "-1"
                    End If
                Else
                    If AllowOverride Then
                        ' With override, the data layer's status and record XML reach the caller
                        ' exactly as it produced them.
                        Return strRet
                    Else
                        strRet(0) = "-1"
                    End If
                End If
            Else
                strRet(0) = "-1"
            End If
            Return strRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
End Class
End Namespace
