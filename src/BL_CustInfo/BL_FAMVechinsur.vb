' Declares field state for a screen's business-layer class, with no methods or properties yet. The
' fields match those of BL_DDReconciliation, except that objDAL here is a
' Loans_DAL.DAL_FAMVechinsur. This includes the status arrays, the XML message helper and the
' schema and caption strings.
Imports System.Xml
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTFunctions
Imports TTDataAccess.FRW
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBS.THEMEPROCBSGEN


Namespace BL_CustInfo

    Public Class BL_FAMVechinsur

#Region "Class Variables"

        Private IntResult As Integer
        Private StrRet(2) As String
        Private StrLclRet(2) As String


        Private acctid As String
        Private prdid As String
        Private Brid As String
        Private retval As String
        ''' <summary>
        ''' Starts at "-1", the value the other screen classes treat as no error.
        ''' </summary>
        Private strretval As String = "-1"
        Private intretval As Integer

        Private dsOM As DataSet
        Private dshdr As DataSet

        Private colParam As Collection
        Private ColnEntVar() As Collection
        'objects initiated
        Private objDAL As New Loans_DAL.DAL_FAMVechinsur
        Private objthedll As New StrManip
        Private objXMLMsg As New TTXMLMessage.clsXMLMessage
        Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Private strerrmsg As String
        Private strLang As String
        Private StrMsgParam As String
        Private strerrmsg1 As String

        'xml properties declaration
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        Private str As String
#End Region

    End Class
End Namespace
