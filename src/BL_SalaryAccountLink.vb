' Checks a salary-account link request before it is saved, by parsing the XML message twice: once
' against the screen schema for the entered fields and once for the event header values. The
' branch is checked for access and the employee is checked through the payout product check, and
' each failed check appends a coded message to the shared error text. Set ScrXmlSchema before
' calling FnRecValdtn, because the first parse uses it.
Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports WELNONOFRW
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO
Imports WELNONO.DAL_CustInfo

Public Class BL_SalaryAccountLink
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    Dim objdal As New DAL_CustInfo.DAL_SalaryAccountLink
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True) 'to set date and currency format
    Dim objttdev As New FRW.TTDeveloper.StrManip
    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim DRSQL As SqlClient.SqlDataReader
    Dim DROLE As OleDbDataReader
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim stracctid As String
    Dim strMnuID As String
    Dim strrec As String
    Dim mode As String
    Dim strLang As String
    Dim strBusnDt As String
    Dim strOPRTN As String
    Dim strDatetime As String
    Dim strerrmsg1 As String
    Dim StrMsg As String
    Dim StrMsgParam As String
    Dim Strappend As String
    Dim StrtblNm As String
    Dim StrFldNm As String
    Dim GDate As Date
    Dim GDDate As Date

    Public Function FnRecValdtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim colResult() As Collection
            Dim DSrset As DataSet
            Dim DsVal As DataSet
            Dim dsrow As DataRow
            Dim StrHdrDet() As String
            Dim strResult As Object
            Dim StrErrFlag As String
            Dim dsMOD As DataSet
            Dim STRBrId As String
            Dim STREmpId As String
            Dim STRAcType As String
            Dim strevOprtnTag As Object
            Dim strevBrId As Object
            Dim strevMnuId As Object
            Dim objDAL_Common As DAL_SAMCommon
            Dim strBrAuthFlag As String
            Dim strResultset() As String
            DSrset = New DataSet
            strResultset = New String(2) {}
            StrHdrDet = New String(2) {}
            DSrset = New DataSet
            StrErrFlag = "-1"
            DsVal = New DataSet
            dsMOD = New DataSet
            objxml.FuncGetXMLString(strxml, colResult, DSrset, strerrmsg, _ScrXmlSchema)
            objxml.FuncGetXMLString(strxml, DsVal, dsMOD, strerrmsg)
            ' Row 0 of DsVal holds the event header values. If that row or any named column is
            ' missing, an exception is thrown and the catch passes it on.
            strLang = DsVal.Tables(0).Rows(0).Item("evUsrBrwLang")
            strevOprtnTag = DsVal.Tables(0).Rows(0).Item("evOprtnTag")
            dsrow = DSrset.Tables(0).Rows(0)
            strResult = DsVal.Tables(0).Rows(0).Item("evUsrId") + DsVal.Tables(0).Rows(0).Item("evMnuId") + Replace(DsVal.Tables(0).Rows(0).Item("evDateTime"), " ", "")
            ' The branch, employee and account type come from the first TBLCONTROL row of the data
            ' parsed against the schema.
            STRBrId = DSrset.Tables("TBLCONTROL").Rows(0).Item("BranchID")
            STREmpId = DSrset.Tables("TBLCONTROL").Rows(0).Item("EmployeeID")
            STRAcType = DSrset.Tables("TBLCONTROL").Rows(0).Item("AccountType")
            strevBrId = DsVal.Tables(0).Rows(0).Item("evBrId")
            strevMnuId = DsVal.Tables(0).Rows(0).Item("evMnuId")
            objDAL_Common = New DAL_SAMCommon
            ' The branch check passes only when the returned string is exactly "True". Any other
            ' value, including "False" or an empty string, appends V012.
            strBrAuthFlag = objDAL_Common.FnIsValidBrId(struniqueid, STRBrId, strevBrId, strevMnuId)
            If strBrAuthFlag <> "True" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", strLang, "MSG"))
                StrErrFlag = "0"
            End If
            ' strBrAuthFlag is reused here. The payout check passes only when it returns "-1", and
            ' any other value appends V009.
            strBrAuthFlag = objdal.FnPayoutPrdIDchk(struniqueid, STREmpId)
            If strBrAuthFlag <> "-1" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"))
                StrErrFlag = "0"
            End If
            ' strBrAuthFlag now holds the rebuilt XML, which carries every message appended above.
            strBrAuthFlag = objxml.FuncSetXMLString(colResult, DSrset, strerrmsg)
            ' Example: the branch is valid but the payout check returns "0", so the result is "0"
            ' plus the XML with V009. When both checks pass, element 1 is Nothing and the XML is
            ' dropped.
            If StrErrFlag = "0" Then
                strResultset(0) = "0"
                strResultset(1) = strBrAuthFlag
            Else
                strResultset(0) = "-1"
                strResultset(1) = Nothing
            End If
            Return strResultset
        Catch ex As Exception
            Throw
        Finally
            ' This runs after strResultset is built, so the returned XML keeps this call's
            ' messages. The next call on the same instance starts from an empty ERRMSG element.
            strerrmsg = "<ERRMSG></ERRMSG>"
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
