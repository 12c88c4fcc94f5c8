' Turns a stored local validation status into the three-slot result array that callers read, with
' slot 0 as the status and slot 1 as the message. FnRecValdtn reads StrLclRet and the class-level
' strretval, writes StrRet and returns that same array. The two properties only hold the screen's
' XML schema and caption.
Imports WELNONO.WELNONOGEN
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Imports System
Imports WELNONO.DAL_CustInfo
Imports WELNONO.DAL_CustInfo.DAL_ECSAvd
Imports System.Data
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports TTDataAccess.FRW.TTDataAccess.DataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTDeveloper.StrManip


Namespace BL_Custinfo
    Public Class BL_BRSBRIDFETCH_CCC

#Region "Variables Declaration"
        Private objDAL As New WELNONO.DAL_CustInfo.DAL_ECSAvd 'Object of DAL Class
        Private IntResult As Integer
        ''' <summary>
        ''' Result handed back by FnRecValdtn: index 0 is the status and index 1 the message. The
        ''' field itself is returned, so an array a caller holds changes on the next call.
        ''' </summary>
        Private StrRet() As String = New String(2) {}
        Private StrLclRet() As String = New String(2) {}
        Private dsOM As DataSet
        Private colParam As Collection
        Private ColnEntVar() As Collection
        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage 'Object of XML Message Class 
        Private strerrmsg As String
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        Private str As String
        Private CusId As String
        Private Brid As String
        Private retval As String
        ''' <summary>
        ''' While this stays "-1", the status from FnRecValdtn depends only on StrLclRet(0); nothing
        ''' in this class assigns it again.
        ''' </summary>
        Private strretval As String = "-1"
        Private intretval As Integer
        Private StrMsgParam As String
        Private strerrmsg1 As String
        Private strMnuId As String
        Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Private strcrtdby As String
        Private strcrtddt As String
        Private strlang As String
        Private mode As String
        Private objdb As New DataAccess
        Private objthedll As New StrManip
        Private objbnksysgen As New clsWELNONOGEN    'Object to WELNONO General File

#End Region


#Region "Module Record Validation"

        ''' <summary>
        ''' Record Validation function is called to validate properties with in th record.  
        ''' </summary>
        Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()
            Dim objsam As DAL_SAMCommon
            Dim strUsrLang As String
            Dim strErrDesc As String
            Try
                dsOM = New DataSet
                objsam = New DAL_SAMCommon
                strUsrLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                ' StrLclRet(0) is a String compared with the number 1, so VB converts it to a
                ' number first: "1" passes, and so does "1.0".
                If StrLclRet(0) = 1 Then
                    StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    ' The string "-1" is converted to the Integer -1. The tests below compare
                    ' intretval with strings the same numeric way.
                    intretval = "-1"
                End If
                ' Example: StrLclRet(0) = "1" gives intretval 1, so StrRet(0) = "1" and StrRet(1)
                ' takes StrLclRet(1). Any other value gives "-1". The result is "0" only when
                ' strretval is not "-1".
                If intretval = "-1" And strretval = "-1" Then
                    StrRet(0) = "-1"
                ElseIf intretval = "1" And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If
                FnRecValdtn = StrRet
            Catch ex As Exception
                ' Throw without an argument rethrows the same exception with its original stack
                ' trace.
                strErrDesc = Err.Description
                Throw
            End Try
        End Function
#End Region

#Region "Procedures"
        Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property

        Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal Value As String)
                _ScrXmlCaption = Value
            End Set
        End Property

#End Region

    End Class
End Namespace
