' Business-layer checks and lookups for two master records, vehicles and relation types, each
' class delegating storage work to its own DAL object. A caller sets ScrXmlSchema (and
' ScrXmlCaption where captions are used), calls FuncInitComp, then either fetches details or runs
' an insert or modify duplicate check. Each check parses the screen XML with the schema, reads the
' browser language, takes the key field from the first row, and asks the DAL. When the DAL answers
' "0", a localized VALIDATION message is appended to the instance field strerrmsg. That field is
' written back into the XML that is returned.
Namespace CUS.BL

#Region "BL_Vehicle Information"

#Region "Class Methods"
    Public Class clsBl_Vehicle
        Private objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
        Private objDAL As New WELNONO.CUS.DAL.clsDAL_Vehicle
        Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Private objttdev As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        Private ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
        '.......Declaration of variables..........
        Private _ScrXmlSchema As String
        ''' <summary>
        ''' Caption source read by FnReadCaption to fill the field name into the V025 message text.
        ''' </summary>
        Private _ScrXmlCaption As String
        Private P_CnStr As String
        Private P_strType As String
        Private mode As String
        Private strlang As String
        ''' <summary>
        ''' Kept on the instance, not per call: it is handed to the XML parse, grown by
        ''' FuncAppendMessage, and then serialized into the returned XML.
        ''' </summary>
        Private strerrmsg As String
        ''' <summary>
        ''' StrtblNm and StrFldNm are set only in FnChkModShrtDescr, where together they form the
        ''' key for the caption lookup.
        ''' </summary>
        Private StrtblNm As String
        Private StrFldNm As String
        Private StrMsgParam As String
        Private strerrmsg1 As String

#End Region

#Region "InitComp"
        'Purpose: To initialize DAL Class
        Function FuncInitComp()
            Try
                ' The catch rethrows unchanged, so callers see the DAL's original exception.
                objDAL.FuncInitComp()
            Catch ex As Exception
                Throw
            Finally
            End Try
        End Function
#End Region

#Region "SelectDetails"
        'Purpose: To fetch information
        'Parameter: uniqueid, ShrtDescr
        'Return:  String
        Public Function FuncSelectDetails(ByVal uniqueid As String, ByVal ShrtDescr As String) As String
            Try
                ' Returns the DAL result as is, keyed by uniqueid and ShrtDescr.
                Return objDAL.FuncCUS_sSelVehicle(uniqueid, ShrtDescr)
            Catch ex As Exception
                Throw
            End Try
        End Function
#End Region

#Region "Check - DUPLICATES CATCHING VALIDATION"
        ''' <summary>
        ''' Duplicate check on the short description before an insert; it returns the status flag in
        ''' slot 0 and the rebuilt XML in slot 1.
        ''' </summary>
        Public Function FnChkInsShrtDescr(ByVal strxml As String, ByVal struniqueid As String) As String()
            Try
                Dim arrColNames() As Microsoft.VisualBasic.Collection
                Dim dsxml As New DataSet
                Dim stshrtDescr As String
                ' The bound 2 gives three slots, 0 to 2; only 0 and 1 are filled, so slot 2 stays
                ' Nothing.
                Dim stchk(2) As String
                Dim stChkRet(2) As String

                ' The later reads of arrColNames and dsxml depend on this call filling them from
                ' strxml according to _ScrXmlSchema.
                objxml.FuncGetXMLString(strxml, arrColNames, dsxml, strerrmsg, _ScrXmlSchema)
                ' The evUsrBrwLang entry picks the language in which the resource text is read.
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(arrColNames, "evUsrBrwLang")
                '************Validation is checked First and then after all the validation is passed the Msg is sent***
                stshrtDescr = CStr(dsxml.Tables(0).Rows(0).Item("ShrtDescr"))
                ' Only the first row of the parsed data set is checked; a "0" in slot 0 of the DAL
                ' answer is treated as a failed check.
                stChkRet = objDAL.Fn_schkInsShrtDescr(struniqueid, stshrtDescr)

                If stChkRet(0) = "0" Then
                    ' The V008 text is read in strlang and appended with no parameter
                    ' substitution.
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", objttdev.FNReadResource("V008", strlang, "MSG"), "")
                    stchk(1) = strerrmsg
                    stchk(0) = "0"
                End If

                ' Maps the DAL flag to the caller's flag; for example, a DAL answer of "1" becomes
                ' "-1", and "0" stays "0".
                If stChkRet(0) = "0" Then
                    stchk(0) = "0"
                Else
                    stchk(0) = "-1"
                End If
                ' Slot 1 always ends up as the re-serialized XML, so any validation message
                ' reaches the caller inside it.
                stchk(1) = objxml.FuncSetXMLString(arrColNames, dsxml, strerrmsg)
                Return stchk
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Duplicate check on the short description for a modify; unlike the insert check, it
        ''' builds its message from a field caption.
        ''' </summary>
        Public Function FnChkModShrtDescr(ByVal strxml As String, ByVal struniqueid As String) As String()
            Try
                Dim arrColNames() As Microsoft.VisualBasic.Collection
                Dim dsxml As New DataSet
                Dim stshrtDescr As String
                Dim stchk(2) As String
                Dim stChkRet(2) As String
                ' These are the table and field names under which the caption is looked up in
                ' _ScrXmlCaption.
                StrtblNm = "CUS_tVehicleMst"
                StrFldNm = "ShrtDescr"

                objxml.FuncGetXMLString(strxml, arrColNames, dsxml, strerrmsg, _ScrXmlSchema)
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(arrColNames, "evUsrBrwLang")
                '************Validation is checked First and then after all the validation is passed the Msg is sent***
                stshrtDescr = CStr(dsxml.Tables(0).Rows(0).Item("ShrtDescr"))
                stChkRet = objDAL.Fn_schkModShrtDescr(struniqueid, stshrtDescr)

                Dim strAssgnMsg As String
                If stChkRet(0) = "0" Then
                    ' The caption for CUS_tVehicleMst.ShrtDescr is substituted into the V025 text
                    ' before it is appended.
                    StrMsgParam = objxml.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V025", strlang, "MSG")
                    strAssgnMsg = objxml.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strAssgnMsg, "")
                    stChkRet(1) = strerrmsg
                    stchk(0) = "0"
                End If

                If stChkRet(0) = "0" Then
                    stchk(0) = "0"
                Else
                    stchk(0) = "-1"
                End If
                ' Same shape as the insert check, with slot 0 holding "0" or "-1" and slot 1
                ' holding the XML with strerrmsg.
                stchk(1) = objxml.FuncSetXMLString(arrColNames, dsxml, strerrmsg)
                Return stchk
            Catch ex As Exception
                Throw
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Set this before calling either check method, because its value is what FuncGetXMLString
        ''' parses against.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        ''' <summary>
        ''' Read only by FnChkModShrtDescr in this class.
        ''' </summary>
        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property

    End Class
#End Region

#Region "BL_RelnType"
    ''' <summary>
    ''' Relation type counterpart of the vehicle class. Here the insert check uses the captioned
    ''' message V023, while the modify check uses the plain message V017.
    ''' </summary>
    Public Class clsBLRelnType
        Private objErr As New THEMEPROCBSFRW.FRW.TTErrorHandler.ErrorHandler
        Private objDAL As New WELNONO.CUS.DAL.Cus_DALRelnType
        Private ObjTHEMEPROCBS As New WELNONO.DAL_THEMEPROCBS.clsTHEMEPROCBS
        Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN
        Private objttdev As New THEMEPROCBSFRW.FRW.TTDeveloper.StrManip
        Private objxml As New THEMEPROCBSFRW.FRW.TTXMLMessage.clsXMLMessage
        '.......Declaration of variables..........
        Private P_CnStr As String
        Private _ScrXmlSchema As String
        Private P_strType As String
        Private mode As String
        Private strlang As String
        Private strerrmsg As String
        Private _ScrXmlCaption As String
        Private dsxml As DataSet
        ''Initialise Function for this component
        Public Function FuncInitComp()
            Try
                objDAL.FuncInitComp()
            Catch ex As Exception
                Throw
            Finally
            End Try
        End Function

        ''' <summary>
        ''' Passes UniqueId and values straight to the DAL select and returns its string.
        ''' </summary>
        Public Function FuncSelectDetails(ByVal UniqueId As String, ByVal values As String) As String
            Try
                Return objDAL.FuncCUS_sSelRelnType(UniqueId, values)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Duplicate check on RelnType before an insert, using the first row of the parsed XML.
        ''' </summary>
        Public Function FnChkInsRelnType(ByVal strxml As String, ByVal struniqueid As String) As String()
            Try
                Dim arrColNames() As Microsoft.VisualBasic.Collection
                Dim dsxml As New DataSet
                Dim strRelnType As String
                Dim strMsgParam As String
                Dim strerrmsg1 As String
                Dim strtblNm As String
                Dim strfldNm As String
                Dim stchk(2) As String
                Dim stChkRet(2) As String

                objxml.FuncGetXMLString(strxml, arrColNames, dsxml, strerrmsg, _ScrXmlSchema)
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(arrColNames, "evUsrBrwLang")
                '************Validation is checked First and then after all the validation is passed the Msg is sent***
                strRelnType = CStr(dsxml.Tables(0).Rows(0).Item("RelnType"))
                ' These names key the caption lookup that fills the V023 message parameter.
                strtblNm = "CUS_tRelnType"
                strfldNm = "RelnType"
                stChkRet = objDAL.Fn_schkInsRelnType(struniqueid, strRelnType)

                Dim strAssgnMsg As String
                If stChkRet(0) = "0" Then
                    ' The caption text replaces the parameter in V023, so the message names the
                    ' field as the screen labels it.
                    strMsgParam = objxml.FnReadCaption(_ScrXmlCaption, strtblNm, strfldNm)
                    strerrmsg1 = objttdev.FNReadResource("V023", strlang, "MSG")
                    strAssgnMsg = objxml.FnAssgnMsgParam(strMsgParam, strerrmsg1)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strAssgnMsg, "")
                    stChkRet(1) = strerrmsg
                    stchk(0) = "0"
                End If

                ' A "0" from the DAL gives "0", and any other value gives "-1".
                If stChkRet(0) = "0" Then
                    stchk(0) = "0"
                Else
                    stchk(0) = "-1"
                End If
                stchk(1) = objxml.FuncSetXMLString(arrColNames, dsxml, strerrmsg)
                Return stchk
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Duplicate check on RelnType for a modify; the V017 text is appended without caption
        ''' substitution.
        ''' </summary>
        Public Function FnChkModRelnType(ByVal strxml As String, ByVal struniqueid As String) As String()
            Try
                Dim arrColNames() As Microsoft.VisualBasic.Collection
                Dim dsxml As New DataSet
                Dim strRelnType As String
                Dim stchk(2) As String
                Dim stChkRet(2) As String

                objxml.FuncGetXMLString(strxml, arrColNames, dsxml, strerrmsg, _ScrXmlSchema)
                strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(arrColNames, "evUsrBrwLang")
                '************Validation is checked First and then after all the validation is passed the Msg is sent***
                strRelnType = CStr(dsxml.Tables(0).Rows(0).Item("RelnType"))
                ' The DAL receives the record id together with the value, so the modify check can
                ' compare against rows other than the one being edited.
                stChkRet = objDAL.Fn_schkModRelnType(struniqueid, strRelnType)

                If stChkRet(0) = "0" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strlang, "MSG"), "")
                    stChkRet(1) = strerrmsg
                    stchk(0) = "0"
                End If

                If stChkRet(0) = "0" Then
                    stchk(0) = "0"
                Else
                    stchk(0) = "-1"
                End If
                ' Returns the XML rebuilt with whatever strerrmsg now holds.
                stchk(1) = objxml.FuncSetXMLString(arrColNames, dsxml, strerrmsg)
                Return stchk
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Must be set before either RelnType check, because it drives the XML parse.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal value As String)
                _ScrXmlSchema = value
            End Set
        End Property

        ''' <summary>
        ''' Read only by FnChkInsRelnType in this class, for the V023 caption.
        ''' </summary>
        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property
    End Class
#End Region
End Namespace
