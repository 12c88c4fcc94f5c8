' Validates that a date range and an amount range are in order. Either bound can be left open by
' passing a sentinel value. The XML is parsed without a schema, and each failed comparison appends
' a V004 message. That message is built from captions read through ScrXmlCaption, so set
' ScrXmlCaption before calling. The result is a status code plus the rebuilt XML.
Option Strict Off
Imports System
Imports System.Data
Imports System.Math
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports WELNONOFRW
Imports WELNONO.WELNONOGEN
Imports TTDataAccess.FRW.TTDataAccess


Public Class BL_ScheduleArrive

    'Account Level Constants and Objects Declarations__________________

    Dim dsOM As DataSet
    Dim DsRes As DataSet
    Dim ColnEntVar() As Collection
    ''' <summary>
    ''' The V004 text is always looked up in this fixed language.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim XMLSchema As String 'Holds the XML schema to be passed for XML generation
    Dim StrErrMsg As String
    Dim strBusnDt As String
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Private _ScrXmlSchema As String
    Dim ScrCaptnSchema As String
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsDALBusnValidation
    Dim objTTDepr As New FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New FRW.CBS_Config.CBS_Config
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Dim objTxn As New DAComCon

    'FUNCTIONS

    Public Function FnFieldValidation(ByVal XMLstr As String, ByVal StartDate As Date, ByVal EndDate As Date, _
    ByVal LowerAmt As Double, ByVal HigherAmt As Double) As String()
        Try
            dsOM = New DataSet
            ' StrLclRet is a field, so every call returns the same array and overwrites the
            ' previous result.
            StrLclRet(0) = "-1"

            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg)
            'CHECKING END DATE IS GREATER THAN START DATE
            If EndDate <> CDate("1/1/1900") Then
                If StartDate > EndDate Then
                    StrLclRet(0) = "0"
                    Dim StrMsgParam As String
                    ' The end-date caption comes first and the start-date caption second,
                    ' separated by "|".
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrCaptnSchema, "TBLCONTROL", "EndDt") & "|" & FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrCaptnSchema, "TBLCONTROL", "StrtDt")
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTTDepr.FNReadResource("V004", strLang, "MSG"))

                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "VALIDATION", StrMsgParam)
                    StrLclRet(1) = StrErrMsg
                End If
            End If

            'CHECKING HIGHER AMOUNT IS GREATER THAN LOWER AMOUNT
            If HigherAmt <> 0 Then
                If LowerAmt > HigherAmt Then
                    StrLclRet(0) = "0"
                    Dim StrMsgParam As String
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrCaptnSchema, "TBLCONTROL", "UpAmt") & "|" & FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrCaptnSchema, "TBLCONTROL", "LowAmt")
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTTDepr.FNReadResource("V004", strLang, "MSG"))

                    ' Both checks use V004, so when both fail two messages are appended in order.
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "VALIDATION", StrMsgParam)
                    StrLclRet(1) = StrErrMsg
                End If
            End If

            ' The status starts at "-1" on each call and any failed check sets "0".
            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If

            ' This replaces any element 1 set above, so the rebuilt XML is returned on both pass
            ' and fail.
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrLclRet
        Catch ex As Exception
            Throw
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

    ''' <summary>
    ''' FnReadCaption reads this caption schema to name the fields in V004.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return (ScrCaptnSchema)
        End Get
        Set(ByVal Value As String)
            ScrCaptnSchema = Value
        End Set
    End Property

End Class
