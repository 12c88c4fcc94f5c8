' Produces a record-validation code from class fields alone. FnRecValdtn reads StrLclRet and
' strretval, sets StrRet(0) to "-1", "1" or "0" from their combination, and returns the StrRet
' field itself. ScrXmlSchema and ScrXmlCaption only store strings for callers.
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.CUS.DAL
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBS.THEMEPROCBSGEN


Namespace BL_Custinfo
Public Class BL_Cersai_Bulk

    'Declare Necessary Variables
    Dim objDAL As New DAL_CustInfo.DAL_ECSAvd 'Declare DAL class
    Dim IntResult As Integer                       'Define IntResult As Integer to Catch the result (-1,0,1)

    Dim StrRet() As String = New String(2) {}      'Declare StrRet(2) As string to include RetunValue & ReturnMessage
    Dim StrLclRet() As String = New String(2) {}
    Dim dsOM As DataSet 'Defining dataset For Combo Controls
    Dim colParam As Collection                          ' Declare Param. Collection variable
    Dim ColnEntVar() As Collection
    Dim objXMLMsg As New clsXMLMessage
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer

    Dim StrMsgParam As String

    Dim strerrmsg1 As String
    Dim strMnuId As String
    Dim objxml As New clsXMLMessage
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim strlang As String
    Dim mode As String
    Dim objdb As New DataAccess
    Dim objthedll As New StrManip
    Dim objbnksysgen As New clsTHEMEPROCBSGEN

    ''' <summary>
    ''' If StrLclRet(0) equals 1, StrLclRet(1) is copied into StrRet(1) and intretval becomes 1;
    ''' otherwise intretval becomes -1. With strretval at its initial "-1", these give "1" and "-1"
    ''' respectively, and any other strretval gives "0".
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()

        Try

            dsOM = New DataSet                                  ' Creating the Dataset
            Dim objSAMDAL As New DAL_SAMCommon
            Dim strlang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If

            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If

            ' StrRet is a field, so every call returns the same array, and StrRet(1) keeps an
            ' earlier message when the current call does not overwrite it.
            Return StrRet

        Catch ex As Exception
            ' Err.Description is captured before the exception is rethrown with its stack intact.
            Dim strerr As String = Err.Description
            Throw
        End Try
    End Function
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

End Class
End Namespace
