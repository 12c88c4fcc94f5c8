' Business layer for preferred investment records that passes calls through to
' clsDAL_PrefInvestments. The two check methods parse screen XML with ScrXmlSchema and take
' InvShrtDescr from the first row of the first table. They ask the DAL about it for insert or
' modify, and on a "0" answer they append V008 or V017 in the user's language. Each returns a
' status of "0" or "-1" with rebuilt message XML; strerrmsg and strlang are instance fields shared
' by both methods.
Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Xml
Imports Microsoft.VisualBasic
Imports THEMEPROCBSFRW
Imports THEMEPROCBS.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports WELNONO.CUS.DAL
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.DAL_THEMEPROCBS

Namespace CUS.BL
Public Class clsBl_PrefInvestments

#Region "Inherited Methods"

    Dim objErr As New FRW.TTErrorHandler.ErrorHandler
    Dim objDAL As New clsDAL_PrefInvestments
    Dim objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Dim objttdev As New StrManip
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    Dim ObjTHEMEPROCBS As New DAL_THEMEPROCBS.clsTHEMEPROCBS
    Dim mode As String
    Dim strlang As String
    Dim strerrmsg As String
    Dim P_CnStr As String
    Dim P_strType As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    ''' <summary>
    ''' Delegates initialisation to the DAL; since no value is assigned, the function returns
    ''' Nothing.
    ''' </summary>
    Public Function FuncInitComp() As Object
        Try
            Call objDAL.FuncInitComp()
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the DAL's string for the given unique id and short description unchanged.
    ''' </summary>
    Public Function FuncSelectDetails(ByVal uniqueid As String, ByVal InvShrtDescr As String) As String

        Try
            Return objDAL.FuncCUS_sSelPrefInvest(uniqueid, InvShrtDescr)
        Catch
            Throw
        End Try

    End Function

#End Region

    Public Function FnChkInsIShrtDescr(ByVal strxml As String, ByVal struniqueid As String) As String()

        Try

            Dim objds As New System.Data.DataSet
            Dim colParam() As Collection
            Dim strshrtdescr As String
            Dim StrRetval(2) As String
            Dim strChkRet(2) As String
            objxml.FuncGetXMLString(strxml, colParam, objds, strerrmsg, ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            ' Throws if the parsed XML has no table or the first table has no rows; the Catch
            ' rethrows it.
            strshrtdescr = objds.Tables(0).Rows(0)("InvShrtDescr")
            strChkRet = objDAL.Fn_schkInsIShrtDescr(struniqueid, strshrtdescr)
            ' Only a DAL status of "0" counts as failure; any other value gives a status of "-1".
            If strChkRet(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", objttdev.FNReadResource("V008", strlang, "MSG"), "")
                StrRetval(1) = strerrmsg
                StrRetval(0) = "0"
            End If
            If strChkRet(0) = "0" Then
                StrRetval(0) = "0"
            Else
                StrRetval(0) = "-1"
            End If

            ' Overwrites the message set above with XML rebuilt from colParam, the DataSet and
            ' strerrmsg.
            StrRetval(1) = objxml.FuncSetXMLString(colParam, objds, strerrmsg)
            Return StrRetval


        Catch
            Throw
        End Try

    End Function

    Public Function FnChkModShrtDescr(ByVal strxml As String, ByVal struniqueid As String) As String()

        Try

            Dim objds As New System.Data.DataSet
            Dim colParam() As Collection
            Dim strshrtdescr As String
            Dim StrRetval(2) As String
            Dim strChkRet(2) As String
            objxml.FuncGetXMLString(strxml, colParam, objds, strerrmsg, ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            strshrtdescr = objds.Tables(0).Rows(0)("InvShrtDescr")
            ' Same flow as FnChkInsIShrtDescr, but this check reports V017.
            strChkRet = objDAL.Fn_schkModIShrtDescr(struniqueid, strshrtdescr)
            If strChkRet(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strlang, "MSG"), "")
                StrRetval(1) = strerrmsg
                StrRetval(0) = "0"
            End If
            If strChkRet(0) = "0" Then
                StrRetval(0) = "0"
            Else
                StrRetval(0) = "-1"
            End If
            StrRetval(1) = objxml.FuncSetXMLString(colParam, objds, strerrmsg)
            Return StrRetval

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Both check methods read this during parsing, so set it before calling them.
    ''' </summary>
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
