' Holds the screen's XML schema and caption strings for callers to set and read; the class has no
' logic of its own and reads neither value.
Imports System.String
Imports System.Data.SqlClient
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage

Namespace BL_CustInfo
    Public Class BL_CusAccStatus
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String

        ''' <summary>
        ''' Plain backing-field property with no checks; any value, including Nothing, is stored as
        ''' given.
        ''' </summary>
        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal strScrXmlCaption As String)
                _ScrXmlCaption = strScrXmlCaption
            End Set
        End Property

        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal strScrXmlSchema As String)
                _ScrXmlSchema = strScrXmlSchema
            End Set
        End Property
    End Class
End Namespace
