' Business-layer checks for an asset code screen: each method parses an XML request into a form
' collection and a DataSet, then returns a three-element string array with a status in element 0
' and response XML in element 1. ScrXmlSchema must be set before any method runs, since every
' parse is given it. FnKeyvaldtn and FnChkExists copy the request's menu, user, date, language and
' operation values into instance fields, which later calls on the same instance overwrite.
' FnChkSum asks the customer-master data layer whether a checksum is already recorded for a
' customer.
Option Strict Off

Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Security.Permissions
Imports WELNONOFRW
Imports System

Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO

Namespace BL_CustInfo

Public Class ClsBL_AssetCodeCreation

    Dim objErr As New FRW.TTErrorHandler.ErrorHandler
    Dim objDAL As New WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
    Private P_CnStr As String
    Private _ScrXmlSchema As String
    Private P_strType As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Message buffer shared across calls: the parser writes to it, messages are appended to it,
    ''' and the response XML is built from it.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim mode As String
    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strlang As String
    Dim objdalcom As New WELNONO.CUS.DAL.clsDAL_CusComFunctions
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    Private _ScrXmlCaption As String
    Dim strCrtdDtTime As String

    ''' <summary>
    ''' Schema passed to FuncGetXMLString on every parse, so it must be assigned first.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim objCollForm() As Collection
            Dim dsxml As New DataSet
            Dim intRetVal As Integer
            Dim strDBTblVal As String
            Dim strFromVal As String
            Dim strToVal As String
            Dim strOutParam() As String
            Dim strOutPara() As String
            Dim strSPName As String
            ReDim strOutPara(2)
            ReDim strOutParam(2)

            ' Fills objCollForm and dsxml from the request XML; the context values below are read
            ' from the collection.
            objxml.FuncGetXMLString(strxml, objCollForm, dsxml, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evOprtnTag")
            Select Case strOutPara(0)
                Case "0"
                    strOutPara(0) = "0"
                Case Else
                    strOutPara(0) = "-1"
            End Select
            ' The response XML is rebuilt from the same collection and DataSet, so the client gets
            ' back its own form data.
            strOutPara(1) = objxml.FuncSetXMLString(objCollForm, dsxml, strerrmsg)
            Return strOutPara
        Catch ex As Exception

            ' Throw without an argument rethrows the original exception with its stack trace
            ' intact.
            Throw
        End Try


    End Function

    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim objCollForm() As Collection
            Dim dsxml As New DataSet
            Dim intRetVal As Integer
            Dim strDBTblVal As String
            Dim strFromVal As String
            Dim strToVal As String
            Dim strOutParam() As String
            Dim strOutPara() As String
            Dim strSPName As String
            ReDim strOutPara(2)
            ReDim strOutParam(2)

            objxml.FuncGetXMLString(strxml, objCollForm, dsxml, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(objCollForm, "evOprtnTag")

            Dim Assetcode As String
            ' Throws if the request has no TBLCONTROL table or that table has no rows; with Option
            ' Strict Off the cell converts to String implicitly.
            Assetcode = dsxml.Tables("TBLCONTROL").Rows(0)("AssetCode")

            If strOutPara(0) = "0" Then
                strOutPara(0) = "0"
                ' V017 is looked up in the caller's browser language and filed under PROCESS.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strOutPara(1) = strerrmsg
                strOutPara(1) = objxml.FuncSetXMLString(objCollForm, dsxml, strerrmsg)
            End If
            ' The status is copied into strOutParam, which is the array actually returned.
            If strOutPara(0) = "0" Then
                strOutParam(0) = "0"
            Else
                strOutParam(0) = "-1"
            End If
            ' Always rebuilt, so any message appended above travels in the returned XML.
            strOutParam(1) = objxml.FuncSetXMLString(objCollForm, dsxml, strerrmsg)
            Return strOutParam

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's result as is when AllowOverride is True; otherwise status "0" means
    ''' a duplicate checksum was found and "-1" means none.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim objCollForm() As Collection
            Dim dsxml As New DataSet
            Dim DsCustomerCheckSumDetails As New DataSet
            Dim intRetVal As Integer
            Dim strDBTblVal As String
            Dim strFromVal As String
            Dim strToVal As String
            Dim strOutParam() As String
            Dim strOutPara() As String
            Dim strSPName As String
            ReDim strOutPara(2)
            ReDim strOutParam(2)

            objxml.FuncGetXMLString(strxml, objCollForm, dsxml, strerrmsg, _ScrXmlSchema)
            Dim checkSum As String
            checkSum = dsxml.Tables("TBLCONTROL").Rows(0)("CheckSum")

            ' The whole local array is replaced by the data layer's result; element 1 is treated
            ' as XML of matching rows.
            strOutParam = objDAL.FuncCUS_sSelCheckSum(strUniqueid, checkSum, cusid)

            ' An empty element 1 means no match, giving status "-1".
            If Not strOutParam(1) = "" Then
                DsCustomerCheckSumDetails = ObjTTdll.FnXMLToDS(strOutParam(1), "")
                ' For example, one matching row with AllowOverride False returns {"0", response
                ' XML holding V091}; the same row with True returns the data layer's array
                ' unchanged.
                If Not (AllowOverride) Then
                    If DsCustomerCheckSumDetails.Tables.Count > 0 Then


                        If DsCustomerCheckSumDetails.Tables(0).Rows.Count > 0 Then
                            strOutParam(0) = "0"
                            ' The V091 text is always read in en-US, not in the caller's language.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            strOutParam(1) = strerrmsg
                            strOutParam(1) = objxml.FuncSetXMLString(objCollForm, dsxml, strerrmsg)

                        Else
                            ' With no rows, element 1 keeps the data layer's XML and is not
                            ' rebuilt from the request.
                            strOutParam(0) = "-1"
                        End If
                    Else
                        strOutParam(0) = "-1"
                    End If
                ElseIf AllowOverride Then
                    Return strOutParam
                Else
                    strOutParam(0) = "-1"
                End If
            Else
                strOutParam(0) = "-1"
            End If

            Return strOutParam
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only stored here; no method in this class reads it.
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
