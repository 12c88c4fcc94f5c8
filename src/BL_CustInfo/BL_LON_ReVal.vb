' Reads a branch ID and an account ID from an XML request into fields and returns a three-element
' status array whose element 0 gives the outcome. Each function parses the request into dsOM using
' ScrXmlSchema, so that property is set before any of them runs. FnRecValdtn always reports "-1"
' and FnRecValdtn_view always reports "1". FnRecValdtn1 asks the data-access object for a result
' and reduces its element 0 to "-1" or "0".
Imports System.Data
Imports System.Data.SqlClient
Imports TTDataAccess.FRW
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports System.DateTime
Imports THEMEPROCBS.DAL_CustInfo
Namespace BL_CustInfo
Public Class BL_LON_ReVal
    Private IntResult As Int32
    ''' <summary>
    ''' StrRet is handed back to callers as the field itself, so a later call on the same instance
    ''' rewrites element 0 of an array that an earlier caller may still hold.
    ''' </summary>
    Private StrRet(2), StrLclRet(2) As String
    Dim acctid, prdid, Brid, retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Private dsOM As DataSet
    Private dshdr As DataSet
    Private objDAL As New DAL_LON_ReVal()
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private objthedll As New TTDeveloper.StrManip
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private objTHEMEPROCBSGEN As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Private strerrmsg As String
    Dim strLang, StrMsgParam, strerrmsg1 As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            ' Only the first row of SAM_tERT is read, so an empty or missing table throws and the
            ' Catch rethrows the exception unchanged.
            Brid = dsOM.Tables("SAM_tERT").Rows(0)("BrID")
            acctid = dsOM.Tables("SAM_tERT").Rows(0)("AcctID")
            StrRet(0) = "-1"

            Return StrRet
        Catch ex As Exception
            Dim strError As String
            strError = Err.Description
            Throw
        End Try
    End Function
    Public Function FnRecValdtn_view(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try

            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0)("BrID")
            acctid = dsOM.Tables("SAM_tERT").Rows(0)("AcctID")
            StrRet(0) = "1"

            Return StrRet
        Catch ex As Exception
            Dim strError As String
            strError = Err.Description
            Throw
        End Try
    End Function
    Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try

            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0)("BrID")
            acctid = dsOM.Tables("SAM_tERT").Rows(0)("AcctID")
            ' StrRet is replaced by the array from FnLngetSecValiddata, so elements 1 and 2 come
            ' from that call.
            StrRet = objDAL.FnLngetSecValiddata(strunqid, Brid, acctid)
            ' Any element 0 other than "-1", for example "1", is reported as "0".
            If StrRet(0) = "-1" Then
                StrRet(0) = "-1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Dim strError As String
            strError = Err.Description
            Throw
        End Try
    End Function

    Public Property ScrXmlCaption() As String

        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set

    End Property
    Public Property ScrXmlSchema() As String

        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set

    End Property

End Class
End Namespace
