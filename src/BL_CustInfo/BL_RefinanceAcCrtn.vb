Option Strict Off
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_CustInfo

Namespace BL_CustInfo
''' <summary>
''' Record validation for the refinance account creation screen. FnRecValdtn parses the message but
''' runs no checks, so a call that does not throw returns "-1" in StrRet(0).
''' </summary>
Public Class BL_RefinanceAcCrtn
    Dim IntResult As Integer
    'Ret Form Function & Dest Ret Will be put in this  variable(array)
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String  'Account Number
    Dim prdid As String  'Product code
    Dim Brid As String  'Branch Code
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    'Dataset to store original message in function
    Dim dsOM As DataSet
    'Dataset to get the header details
    Dim dshdr As DataSet
    Dim colParam As Collection
    'Variables for XMl Message
    '___________________________
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_CustInfo.DAL_RefinanceAcCrtn
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String 'Replacing Msg Parameters with Actual Values 
    Dim strerrmsg1 As String
    'To Set the Schema and Validation XMLs
    '_______________________________________________________
    Dim _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String
    '_______________________________________________________

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            ' Parses XMLmsg into ColnEntVar and dsOM against _ScrXmlSchema, so ScrXmlSchema must
            ' be set before this is called.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            ' Nothing in this method sets "0", so every message that parses is reported as passing.
            StrRet(0) = "-1"

            Return StrRet


            '__________________________________________________________________________________________________                  
        Catch ex As Exception
            retval = Err.Description
            Throw
        End Try

    End Function


    'To Read the Caption of the data corresponds to its ID
    '______________________________________________________
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    '_____________________________________________________

    'To Set and Read the Schema. For Performing Common Validation
    '______________________________________________________________
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    '_____________________________________________________

End Class
End Namespace
