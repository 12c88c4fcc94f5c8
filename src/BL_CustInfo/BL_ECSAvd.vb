' Gives a screen a record-validation entry point that returns the same three-slot status array as
' the other screen classes. FnRecValdtn reads the browser language from ColnEntVar and derives
' slot 0 of the result from the StrLclRet and strretval fields. The properties hold the schema and
' caption XML.
Imports System.Xml
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTFunctions
Imports TTDataAccess.FRW
Imports TTDataAccess.FRW.TTDataAccess

Namespace BL_Custinfo
Public Class BL_ECSAvd

#Region "Class Variables"
    'objects initiated
    Private objDAL As New DAL_CustInfo.DAL_ECSAvd
    Private IntResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String

    Private dsOM As DataSet
    Private colParam As Collection

    'to collect all values from all controls through dsg 
    Private ColnEntVar() As Collection
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private strerrmsg As String

#End Region


#Region "Properties"

    'xml properties declaration
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String

#End Region

#Region "Class Variables"
    Private str As String
    Private CusId As String
    Private Brid As String
    Private retval As String
    Private strretval As String = "-1"
    Private intretval As Integer
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Private strMnuId As String
    Private objxml As New TTXMLMessage.clsXMLMessage
    Private strcrtdby As String
    Private strcrtddt As String
    Private strlang As String
    Private mode As String
    'objects initiated
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objthedll As New TTDeveloper.StrManip
    Private objbnksysgen As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN

#End Region

#Region "Gettting Validated values"

    ''' <summary>
    ''' StrRet is a field that is not recreated here, so every call returns the same array object. A
    ''' caller keeping an earlier result will see its slot 0 overwritten.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()

        Try
            dsOM = New DataSet
            Dim objsam As New DAL_SAMCommon
            ' This local hides the strlang field, so the field keeps its value.
            Dim strlang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            

            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' Example: with strretval at "-1", a StrLclRet(0) equal to 1 gives "1", and any other
            ' value gives "-1".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            ' The exception is caught and not rethrown, so the function ends without a Return and
            ' the caller gets Nothing instead of an array.
            Dim strerrmsg As String = Err.Description
        End Try
    End Function
#End Region

#Region "Properties"

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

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
