' Server-side checks for the dividend received entry screen. Each public method unpacks the
' screen's XML message with FuncGetXMLString into a DataSet and the entity collections, using the
' schema held in ScrXmlSchema. Each method returns a string array: element 0 is the status, "0"
' when a message was raised and "-1" otherwise, and element 1 is the screen XML rebuilt by
' FuncSetXMLString. FnKeyvaldtn and FnChkExists copy event values such as menu, user, dates,
' language and operation tag into instance fields, overwriting them on every call. FnChkSum is the
' method here that calls the data layer, through objDAL.
Imports System.Data.SqlClient
Imports System.Math
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW
Imports WELNONO.DAL_CustInfo
Imports WELNONOFRW.FRW.TTErrorHandler
Namespace BL_CustInfo
Public Class ClsBL_DividendReceivedEntry

    Private objErr As New ErrorHandler
    Private objDAL As New clsDAL_CustomerMaster
    Private P_CnStr As String
    ''' <summary>
    ''' Schema passed to FuncGetXMLString by each public method, so set it through ScrXmlSchema
    ''' before calling them.
    ''' </summary>
    Private _ScrXmlSchema As String
    Private P_strType As String
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private objxml As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Message buffer: FuncAppendMessage results are stored back here and then handed to
    ''' FuncSetXMLString, so the returned XML carries what it holds at that point.
    ''' </summary>
    Private strerrmsg As String
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Menu id, user id and log date of the latest FnKeyvaldtn or FnChkExists call, read from the
    ''' event values.
    ''' </summary>
    Private strScreen, strcrtdby, strcrtddt As String
    Private intResult As Integer
    ''' <summary>
    ''' Operation tag (evOprtnTag) of the latest call; FnKeyvaldtn branches on the tags N, M and V.
    ''' </summary>
    Private struniqueid, mode As String
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private strlang As String
    Private objdalcom As New WELNONO.CUS.DAL.clsDAL_CusComFunctions
    Private dsxml As DataSet
    Private strscreenxml As String
    Private intA As Integer
    Private _ScrXmlCaption As String
    Private strCrtdDtTime As String

#Region "Validate Primary keys -Add Mode"


    ''' <summary>
    ''' Primary Keys are validated
    ''' </summary>
    ''' <param name="struniqueid"></param>
    ''' <param name="strxml"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim ColnEntVar() As Collection
        Dim dsxml As New DataSet
        Dim tblcontrol, tblname, pkval, accttype, screenid, pkstring As String
        Dim strretarr(2), straccttype(2), strdivExceedXml, errmsg, strDataset As String
        Dim ObjPrimaryKey As DAL_SAMCommon
        Dim isExists As Boolean

        Try
            dsxml = New DataSet
            strretarr = New String(2) {}
            straccttype = New String(2) {}
            ' Fills ColnEntVar with the event values and dsxml with the screen tables; both are
            ' used again by FuncSetXMLString at the end.
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            struniqueid = strScreen & strcrtdby & strCrtdDtTime
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            struniqueid = strScreen & strcrtdby & strcrtddt
            '********Validation of Primary keys starts********
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            If mode = "N" Or mode = "M" Or mode = "V" Then
                tblname = "TBLCONTROL"
                ObjPrimaryKey = New DAL_SAMCommon

                tblname = ""
                accttype = ""
                screenid = ""
                pkval = ""

            End If


            ' strretarr was just reallocated, so element 0 is Nothing; VB compares Nothing as an
            ' empty string, which does not equal "0", so the status here is "-1".
            If strretarr(0) = "0" Then
                strretarr(0) = "0"
            Else
                strretarr(0) = "-1"
            End If

            ' Element 1 is the screen XML rebuilt from ColnEntVar, dsxml and strerrmsg, so the
            ' caller receives the consolidated messages with the data.
            strretarr(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return strretarr


        Catch ex As Exception

            ' Rethrows unchanged, so a malformed message or a missing table reaches the caller.
            Throw

        End Try

    End Function
#End Region

#Region "Key check exists"
    '<summary>
    'To check for the key values duplication
    '</summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()

        Dim dsXML As New DataSet
        Dim ColnEntVar() As Collection
        Dim strretarr(2), strOutParam() As String
        Dim dsOM As DataSet
        Try

            dsXML = New DataSet
            strOutParam = New String(2) {}
            strretarr = New String(2) {}

            ' Same unpacking as FnKeyvaldtn; the result has the same two-element shape.
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsXML, strerrmsg, ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            If strretarr(0) = "0" Then
                strretarr(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strretarr(1) = strerrmsg
                strretarr(1) = objxml.FuncSetXMLString(ColnEntVar, dsXML, strerrmsg)
            End If

            ' strretarr is freshly allocated, so element 0 is Nothing and not "0"; the status is
            ' "-1" and element 1 is the rebuilt screen XML.
            If strretarr(0) = "0" Then
                strOutParam(0) = "0"
            Else
                strOutParam(0) = "-1"
            End If
            strOutParam(1) = objxml.FuncSetXMLString(ColnEntVar, dsXML, strerrmsg) 'xml from ds.. needs to be given back to the xml
            Return strOutParam 'returned to ajax.. consolidated error message will be returned. Errorno in the first pos..

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Checksum"
    ''' <summary>
    ''' Looks up the CheckSum sent in TBLCONTROL for the given customer and reports any rows found
    ''' as exception V091, unless the caller allows an override.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Dim dsXML, dsChkSum As New DataSet
        Dim ColnEntVar() As Collection
        Dim strretarr(2), strOutParam() As String
        Dim dsOM As DataSet
        Dim checksumval As String
        Try
            dsXML = New DataSet
            dsChkSum = New DataSet
            strOutParam = New String(2) {}
            strretarr = New String(2) {}
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsXML, strerrmsg, ScrXmlSchema)
            ' TBLCONTROL must have a first row with a CheckSum column; otherwise this throws to
            ' the caller.
            checksumval = dsXML.Tables("TBLCONTROL").Rows(0).Item("CheckSum")
            ' The DAL array becomes the result, so its element 1 is returned unchanged on the "-1"
            ' paths where a table exists.
            strOutParam = objDAL.FuncCUS_sSelCheckSum(strUniqueid, checksumval, cusid)
            If strOutParam(1) <> "" Then
                dsChkSum = ObjTTdll.FnXMLToDS(strOutParam(1), "")
                ' Example: the DAL returns XML whose first table has one row and AllowOverride is
                ' False; the status becomes "0" and element 1 becomes the screen XML carrying
                ' V091. With no rows or no tables, the status is "-1".
                If AllowOverride = False Then
                    If dsChkSum.Tables.Count > 0 Then
                        If dsChkSum.Tables(0).Rows.Count > 0 Then
                            strOutParam(0) = "0"
                            ' The V091 text is read for en-US here, not for the user's language.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            strOutParam(1) = strerrmsg
                            strOutParam(1) = objxml.FuncSetXMLString(ColnEntVar, dsXML, strerrmsg)
                        Else
                            strOutParam(0) = "-1"
                        End If
                    Else
                        strOutParam(0) = "-1"
                    End If
                ElseIf AllowOverride = True Then
                    ' With an override allowed, the DAL array is returned as it came, without a
                    ' status being set here.
                    Return strOutParam
                Else
                    strOutParam(0) = "-1"
                End If
            Else
                ' An empty element 1 from the DAL counts as a pass.
                strOutParam(0) = "-1"
            End If
            Return strOutParam 'returned to ajax.. consolidated error message will be returned. Errorno in the first pos..
        Catch ex As Exception
            Throw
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
