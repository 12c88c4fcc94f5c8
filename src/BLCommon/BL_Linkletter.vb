' Validates the link-letter screen's branch and customer keys, and checks whether an image already
' exists for a customer, purpose and image type. Each public method parses the incoming XML into
' the shared collection and dataset fields using ScrXmlSchema, reads the user's language, and
' calls data-layer checks. On a failed check it appends a message whose parameter is a field
' caption taken from ScrXmlCaption. It returns a two-element array: a status code, then the screen
' XML rebuilt with the dataset and messages. Both properties should be set before either method
' runs.
Imports THEMEPROCBS.DAL_CustInfo
Imports TTDataAccess
Imports THEMEPROCBS.THEMEPROCBSGEN
Imports THEMEPROCBS.DALCommon
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Namespace BLCommon
Public Class BL_Linkletter

    Private _ScrXmlSchema As String
    Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
    Private strerrmsg As String
    Private ObjTTdll As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
    Private strlang As String
    Private _ScrXmlCaption As String
    Private objDAL As New WELNONO.DALCommon.DAL_Linkletter
    Private colnEntVar() As Collection
    Private ds As New DataSet
    Private StrRet(2), StrLclRet(2) As String
    Private StrtblNm As String
    Private StrFldNm As String
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Private StrCusId As String
    Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
    Private StrPurpose As String
    Private StrImageType As String
    ''' <summary>
    ''' Both the branch check and the customer check always run, so both failures can be reported
    ''' together. Element 0 is "0" if either fails and "-1" only when both pass.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Try
            StrRet = New String(2) {}
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            Dim strbrid As String = ds.Tables("Lon_tinstent").Rows(0).Item("BrId")
            StrCusId = ds.Tables("Lon_tinstent").Rows(0).Item("Acctid")
            StrPurpose = ds.Tables("CUS_tLinkletter").Rows(0).Item("Purpose")
            StrImageType = ds.Tables("CUS_tLinkletter").Rows(0).Item("ImgType")
            StrtblNm = "Lon_tinstent"
            StrFldNm = "BrId"
            Dim objcom As New DAL_SAMCommon
            Dim strmnuid As String = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            Dim stropr As String = ds.Tables("TBLCONTROL").Rows(0).Item("OprBrID")
            ' Branch validity is judged with the operating branch from TBLCONTROL and the menu ID
            ' from the entity variables.
            Dim blnresult As Boolean = objcom.FnIsValidBrId(struniqueid, strbrid, stropr, strmnuid)
            Dim strbrmsg, strcusmsg As String
            If blnresult = False Then
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                strbrmsg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strbrmsg, "")
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If
            ' The table and field names are repointed at Acctid so the customer message uses the
            ' account field's caption.
            StrtblNm = ""
            StrFldNm = ""
            StrMsgParam = ""
            strerrmsg1 = ""
            StrtblNm = "Lon_tinstent"
            StrFldNm = "Acctid"

            ' The data layer's element 0 of "0" marks a failed customer check.
            StrLclRet = objDAL.FunCusIDChk(struniqueid, StrCusId)

            If StrLclRet(0) = "0" Then

                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                strcusmsg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strcusmsg, "")
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"

            End If
            ' StrRet was created empty at the start of the call, so element 0 stays "0" only if a
            ' check set it. For example, if both checks pass it holds Nothing, which is not "0",
            ' so it becomes "-1".
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)

            Return StrRet

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Element 0 of the data layer's result decides the outcome. "-1" means an image is already
    ''' stored: its path is copied into the screen dataset and a message built from resource V023 is
    ''' appended.
    ''' </summary>
    Public Function FnImgExists(ByVal struniqueid As String, ByVal strxml As String) As String()
        objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
        strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
        StrCusId = ds.Tables("Lon_tinstent").Rows(0).Item("Acctid")
        StrPurpose = ds.Tables("CUS_tLinkletter").Rows(0).Item("Purpose")
        StrImageType = ds.Tables("CUS_tLinkletter").Rows(0).Item("ImgType")
        StrtblNm = "CUS_tLinkletter"
        StrFldNm = "ImgType"

        StrLclRet = objDAL.FunImgExist(struniqueid, StrCusId, StrPurpose, StrImageType)
        If StrLclRet(0) = "-1" Then
            Dim strvalue As String
            Dim dsfetchpath As New DataSet
            ' The returned XML holds the stored path in its first table's first row.
            dsfetchpath = ObjTTdll.FnXMLToDS(StrLclRet(1), "")
            ds.Tables("CUS_tLinkletter").Rows(0).Item("ImgPath") = dsfetchpath.Tables(0).Rows(0).Item("ImgPath")


            StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)

            strerrmsg1 = ObjTTdll.FNReadResource("V023", strlang, "MSG")
            strvalue = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strvalue, "")
            StrLclRet(1) = strerrmsg
            StrRet(0) = "-1"

        End If

        ' Any result other than "0", including "-1", yields "-1". For example, FunImgExist
        ' returning "-1" gives StrRet(0) = "-1".
        If StrLclRet(0) = "0" Then
            StrRet(0) = "0"
        Else
            StrRet(0) = "-1"
        End If
        ' Rebuilding from ds carries the copied ImgPath and any messages back to the screen.
        StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)

        Return StrRet
    End Function


    ''' <summary>
    ''' Caption XML that FnReadCaption searches by table and field name.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' Schema passed to FuncGetXMLString when each method parses its input.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
End Class

End Namespace
