' Handles request XML for a screen. Each method converts it to a DataSet and entity variables with
' FuncGetXMLString using ScrXmlSchema, and returns a string array with a status in element 0 and
' XML or text in element 1. FnKeyvaldtn and FnChkExists copy the menu ID, user, dates, language
' and operation tag from the entity variables into instance fields, which keep those values until
' the next such call on the same object. FnChkSum reads the CheckSum from the TBLCONTROL row and
' asks clsDAL_CustomerMaster for records with that checksum and customer. It rejects them with
' V091 unless the caller allows an override.
Imports System
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports THEMEPROCBSFRW.FRW.TTErrorHandler
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.DAL_CustInfo
Imports THEMEPROCBS.DAL_THEMEPROCBS
Imports WELNONO.CUS.DAL

Namespace BL_CustInfo
Public Class ClsBL_ScripMaster
    Private objErr As New ErrorHandler
    ''' <summary>
    ''' Used only by FnChkSum, for the checksum lookup.
    ''' </summary>
    Private objDAL As New clsDAL_CustomerMaster
    Private P_CnStr As String
    Private _ScrXmlSchema As String
    Private P_strType As String
    Private ObjTHEMEPROCBS As New clsTHEMEPROCBS
    Private objxml As New clsXMLMessage
    Private strerrmsg As String
    Private objTHEMEPROCBSGEN As New clsTHEMEPROCBSGEN
    Private strScreen As String
    Private strcrtdby As String
    Private strcrtddt As String
    Private intResult As Integer
    Private struniqueid As String
    Private mode As String
    Private ObjTTdll As New StrManip
    Private strlang As String
    Private objdalcom As New clsDAL_CusComFunctions
    Private dsxml As DataSet
    Private strscreenxml As String
    Private intA As Int32
    Private _ScrXmlCaption As String
    Private strCrtdDtTime As String

#Region " XML Schema "
    ''' <summary>
    ''' Schema handed to FuncGetXMLString by every method in this class.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

#End Region

#Region "FnKeyvaldtn"
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim dsxml As New DataSet
        Dim intA As Int32
        Dim strLclErrMsg As String, retval As String
        Dim arrRet(2) As String
        Dim struniqueidB As String, strScrnNm As String, struser As String, strUsrLang As String
        Dim dtdate As String
        Dim strws As String
        Dim sfxval As String
        Dim strnumschid As String
        Dim pRefnoval As Boolean
        Dim TBLNAMECHK As String
        Dim objSAMCommon As DAL_SAMCommon

        Try
            Dim arrRetVal(2) As String
            'Convert XML to DataSet
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)

            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' struniqueid here is the parameter, which hides the field of the same name, so the
            ' field is not changed and the composed ID exists only for this call.
            struniqueid = strScreen & strcrtdby & strCrtdDtTime
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' The ID built just above is replaced; the final value joins the menu ID, user ID and
            ' log date rather than the date-time.
            struniqueid = strScreen & strcrtdby & strcrtddt
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            If mode = "N" Or mode = "M" Or mode = "V" Then
                TBLNAMECHK = "TBLCONTROL"
                objSAMCommon = New DAL_SAMCommon

                struniqueidB = ""
                strScrnNm = ""
                strws = ""
                dtdate = ""

            End If

            If arrRet(0) = "0" Then
                arrRet(0) = "0"
            Else
                arrRet(0) = "-1"
            End If
            ' Element 1 is the XML rebuilt by FuncSetXMLString from the entity variables, the
            ' DataSet and strerrmsg.
            arrRet(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return arrRet

        Catch
            Throw
        End Try

    End Function
#End Region

#Region "FnChkExists"
    ''' <summary>
    ''' Refreshes the same context fields as FnKeyvaldtn, without composing a unique ID, and returns
    ''' the rebuilt XML in element 1.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim dsxml As New DataSet
        Dim intA As Int32
        Dim strLclErrMsg As String
        Dim dtdate As String
        Dim arrRet As String()
        Dim retmsg As String()

        Try
            retmsg = New String(2) {}
            arrRet = New String(2) {}
            'Convert XML to DataSet
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)
            strScreen = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strCrtdDtTime = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            mode = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            If arrRet(0) = "0" Then
                arrRet(0) = "0"

                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                arrRet(1) = strerrmsg
                arrRet(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)

            End If
            If arrRet(0) = "0" Then
                retmsg(0) = "0"
            Else
                retmsg(0) = "-1"
            End If
            retmsg(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return retmsg
        Catch
            Throw
        End Try

    End Function
#End Region

#Region "FnCheckSum"

    ''' <summary>
    ''' Checks whether the submitted checksum is already on record for cusid. Without override,
    ''' matches give "0" plus a V091 message and no match gives "-1". With override, the lookup's
    ''' array comes back as the DAL produced it whenever its element 1 is not empty.
    ''' </summary>
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Dim ColnEntVar() As Collection
        Dim dsxml As New DataSet
        Dim dsCheckSumDetails As New DataSet
        Dim intA As Int32
        Dim strLclErrMsg As String
        Dim dtdate As String
        Dim arrRet As String()
        Dim retmsg As String()

        Try
            retmsg = New String(2) {}
            arrRet = New String(2) {}
            'Convert XML to DataSet
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsxml, strerrmsg, _ScrXmlSchema)
            ' Needs a TBLCONTROL table with a first row and a CheckSum column, or the exception is
            ' rethrown.
            Dim strCheckSum As String = dsxml.Tables("TBLCONTROL").Rows(0).Item("CheckSum")
            ' The DAL array replaces the fresh one. Element 1 is read as XML listing matching
            ' records, and Nothing counts as empty because VB compares Nothing equal to "".
            arrRet = objDAL.FuncCUS_sSelCheckSum(strUniqueid, strCheckSum, cusid)

            If arrRet(1) <> "" Then
                dsCheckSumDetails = ObjTTdll.FnXMLToDS(arrRet(1), "")

                ' Worked case: the lookup returns one matching row and AllowOverride is False, so
                ' element 0 becomes "0" and V091 is appended under BREXCEPTIONS. With
                ' AllowOverride True, the same result returns unchanged so the caller decides.
                If AllowOverride = False Then
                    ' A result with no tables, or no rows in its first table, counts as no match
                    ' and gives "-1".
                    If dsCheckSumDetails.Tables.Count > 0 Then
                        If dsCheckSumDetails.Tables(0).Rows.Count > 0 Then
                            arrRet(0) = "0"

                            ' The V091 text is read in en-US, not in the language held in strlang.
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                            arrRet(1) = strerrmsg
                            ' The plain text set just above is replaced by the rebuilt XML, which
                            ' is what the caller receives.
                            arrRet(1) = objxml.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
                            Return arrRet
                        Else
                            arrRet(0) = "-1"
                        End If
                    Else
                        arrRet(0) = "-1"
                    End If
                ElseIf AllowOverride = True Then
                    Return arrRet
                Else
                    arrRet(0) = "-1"
                End If
            Else
                arrRet(0) = "-1"
            End If

            ' For the "-1" outcomes, element 1 keeps whatever the DAL put there.
            Return arrRet

        Catch
            Throw
        End Try

    End Function
#End Region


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
