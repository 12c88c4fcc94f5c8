' Works out a status array for record validation from a local result slot and a class-level status
' string, and also holds two screen XML strings as properties. FnRecValdtn first reads the user's
' browser language from the entry-variable collection. It then maps the two status values to "-1",
' "1" or "0" in StrRet(0). All working values live in fields, so each call returns the same array
' instance, and that array keeps values set by earlier calls.
Imports System.Data
Imports System.Math
Imports TTDataAccess.FRW
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports System.String
Namespace BL_Custinfo
Public Class BL_Cersai_Rpt
    Private objDAL As New DAL_CustInfo.DAL_ECSAvd
    Dim IntResult As Integer
    ''' <summary>
    ''' Each array has three slots, indexes 0 to 2; slot 0 carries the status code and slot 1 the
    ''' text copied along with it.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar As Collection()
    Private objXMLMsg As New clsXMLMessage
    Private strerrmsg As String 'Variable to fetch error message description
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str, CusId, Brid, retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String 'Variable used for Message Param value
    Dim strerrmsg1 As String
    Dim strMnuId As String
    Dim objxml As New clsXMLMessage
    Dim strcrtdby, strcrtddt, strlang, mode As String
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objthedll As New StrManip
    Dim objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()
        Dim blnResult As Boolean
        Try
            dsOM = New DataSet
            Dim objDAlCommon As New DAL_SAMCommon
            Dim brwlng, strcode, id, strRecsts As String
            brwlng = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' StrLclRet(0) is a string compared with the number 1, so VB compares it as a number:
            ' "1" matches, while "-1", "0" or an unset slot do not.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' Worked case: StrLclRet(0) = "1" gives intretval 1, and with strretval at its initial
            ' "-1", StrRet(0) becomes "1". Any other strretval gives "0".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"

            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Dim strerrmsg As String
            strerrmsg = Err.Description
            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace.
            Throw
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal strScrXmlSchema As String)
            _ScrXmlSchema = strScrXmlSchema
        End Set
    End Property

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal strScrXmlCaption As String)
            _ScrXmlCaption = strScrXmlCaption
        End Set
    End Property
End Class
End Namespace
