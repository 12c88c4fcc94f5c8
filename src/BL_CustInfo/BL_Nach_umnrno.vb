' Holds one validation entry point that combines two status flags into a three-element result
' array whose element 0 is "-1", "1" or "0". FnRecValdtn reads the user's browser language from
' the entity-variable collections, then decides from StrLclRet(0), intretval and strretval which
' code to return.
Imports System.Data
Imports System.Data.SqlClient
Imports TTDataAccess.FRW
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports System.DateTime
Namespace BL_Custinfo
Public Class BL_Nach_umnrno
    Dim objDAL As New WELNONO.DAL_CustInfo.DAL_Nach_umnrno
    Private IntResult As Int32
    
    Private StrRet(2), StrLclRet(2) As String
    Private dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String
    Private CusId, Brid, retval As String
    ''' <summary>
    ''' Starts as "-1", which is the value under which the result in FnRecValdtn follows intretval.
    ''' </summary>
    Private strretval As String = "-1"
    Dim intretval As Integer
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Dim strMnuId As String
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim strlang As String
    Dim mode As String
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objthedll As New TTDeveloper.StrManip
    Dim objbnksysgen As New THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()
        Try
            dsOM = New DataSet
            Dim objSAMDAL As New WELNONO.CustInfo.BL.DAL_SAMCommon
            Dim strUsrLang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' StrLclRet(0) is a string compared with the integer 1, so it is converted to a
            ' number, and only a value that converts to 1 copies element 1 into the result.
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                ' The string literals assigned to intretval are converted to the Integer values 1
                ' and -1.
                intretval = "1"
            Else
                intretval = "-1"
            End If
            ' With strretval at "-1", intretval -1 gives "-1" and intretval 1 gives "1", and any
            ' other strretval gives "0".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Dim strError As String
            strError = Err.Description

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
