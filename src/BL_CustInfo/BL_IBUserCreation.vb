Imports System.Xml
Imports THEMEPROCBSFRW.FRW
Imports THEMEPROCBSFRW.FRW.TTDeveloper
Imports THEMEPROCBSFRW.FRW.TTFunctions
Imports THEMEPROCBSFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW
Imports TTDataAccess.FRW.TTDataAccess
Imports THEMEPROCBS.THEMEPROCBSGEN


Namespace BL_CustInfo


    ''' <summary>
    ''' Validates the IB user creation screen. Each public method returns a three-slot array. Slot 0
    ''' is "-1" when every check passed and "0" when one failed. Slot 1 is the screen XML rebuilt
    ''' with the collected messages.
    ''' </summary>
    Public Class BL_IBUserCreation

#Region "Class Variables"

        'IntResult is used for validation
        'if IntResult = -1 then there is no error 
        'if IntResult = 0 then there is an error
        Private IntResult As Integer
        'to get the menu from dsg
        Private strMnuID As String
        Private strOPRTN As String
        'to store the business date
        Private strBusnDt As String
        ''' <summary>
        ''' This array is a class field, so every call on the same instance returns the same array
        ''' object and overwrites what an earlier caller got back.
        ''' </summary>
        Private StrRet(2) As String
        Private StrLclRet(2) As String
        Private StrErrMsg As String
        Private XMLSchema As String
        Private strBsnsXML As String
        ''' <summary>
        ''' Only FnKeyvaldtn and FnChkExists change this, so messages come out in en-US until one of
        ''' them has run on this instance.
        ''' </summary>
        Private strLang As String = "en-US"
        'to collect all controls according to second XMLSchema
        Private dsHdrDet As DataSet
        Private dsDep As DataSet
        'to collect list of parameters  
        Private colParam As Collection
        'to collect all values from all controls through dsg 
        Private ColnEntVar() As Collection
        Private inti As Integer

        Private objXMLMsg As New TTXMLMessage.clsXMLMessage
        Private objBSyGen As New clsTHEMEPROCBSGEN
        Private objBLVldn As New clsBLBusnValidation
        Private objTDll As New StrManip
        Private objBsnscmp As New clsBusnsOprtnComp
        Private objDAL As New DAL_CustInfo.DAL_IBUserCreation
        Private objTHEMEPROCBSGEN As New WELNONO.THEMEPROCBSGEN.clsTHEMEPROCBSGEN

#End Region

#Region "Properties"

        ''' <summary>
        ''' Must be set before any validation call, because it is the schema used to parse the
        ''' incoming screen XML.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return Me.XMLSchema
            End Get
            Set(ByVal value As String)
                XMLSchema = value
            End Set
        End Property

#End Region

#Region "FnKeyFieldValdtion"
        ''' <summary>
        ''' Checks every header row built from BrID, PrdID and AcctID: branch access for the
        ''' operator's branch and menu (V012), product existence (V009) and account existence
        ''' (V015).
        ''' </summary>
        Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
            Try
                'initializing variables
                IntResult = -1
                ' These are class fields that the instance keeps between calls, so they are reset
                ' here.
                StrLclRet(0) = "-1"

                dsDep = New DataSet
                objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema) 'get xml into dataset

                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' The control table must have at least one row carrying BOXML, otherwise this
                ' throws.
                strBsnsXML = CType(dsDep.Tables("TBLCONTROL").Rows(0)("BOXML"), String)

                'to get dataset with header xml for the aggregated column values 
                dsHdrDet = New DataSet
                dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
                For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1

                    Dim objSAM As New DAL_SAMCommon
                    Dim blnIsValid As Boolean
                    ' The row's branch is checked against the operator's branch and the menu ID.
                    blnIsValid = objSAM.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)

                    If blnIsValid = True Then
                    Else
                        IntResult = 0
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                    End If

                    ' An empty product name means the product was not found.
                    StrLclRet(0) = "-1"
                    If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                        StrLclRet(0) = "0"
                    End If

                    If Not StrLclRet(0) = "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                    End If

                    ' The account must exist for this branch and product together, not just by its
                    ' number.
                    StrLclRet(0) = "-1"
                    If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                        StrLclRet(0) = "0"
                    End If

                    If Not StrLclRet(0) = "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                    End If

                Next inti


                'to assign validated values to function
                StrRet(0) = IntResult
                ' The XML is rebuilt from the same collections that were parsed, with StrErrMsg
                ' added.
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)

                Return StrRet
            Catch ex As Exception
                Throw

            End Try
        End Function
#End Region

#Region "FnKeyvaldtn"
        ''' <summary>
        ''' Parses the screen XML and sets strLang from evUsrBrwLang for later calls on this
        ''' instance. StrRet is a fresh local array, so slot 0 always comes back "-1".
        ''' </summary>
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

            Try
                ' These locals shadow the class fields, so the state parsed by FnKeyFieldValdtion
                ' is left as it was.
                Dim ColnEntVar() As Collection
                Dim dtsSch As New DataSet
                Dim StrRet(2) As String
                Dim strldtRet(2) As String
                Dim objTHEMEPROCBSFRWXML As New TTXMLMessage.clsXMLMessage
                objTHEMEPROCBSFRWXML.FuncGetXMLString(strxml, ColnEntVar, dtsSch, StrErrMsg, ScrXmlSchema) 'get xml into dataset
                Dim strMnuId As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim struserid As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                Dim strlogdate As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                Dim strlogdatetime As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                strLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

                If StrRet(0) = "0" Then
                    StrRet(0) = "0"
                Else
                    StrRet(0) = "-1"
                End If
                StrRet(1) = objTHEMEPROCBSFRWXML.FuncSetXMLString(ColnEntVar, dtsSch, StrErrMsg)
                Return StrRet
            Catch ex As Exception
                Throw
            End Try


        End Function
#End Region

#Region "FnChkExists "
        ''' <summary>
        ''' Does the same parsing as FnKeyvaldtn. strldtRet is a fresh local, so the "0" branch is
        ''' not taken and slot 0 comes back "-1".
        ''' </summary>
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
            Try
                'declaring variables 
                Dim ColnEntVar() As Collection
                Dim dtsSch As New DataSet
                Dim StrRet(2) As String
                Dim strldtRet(2) As String
                Dim objTHEMEPROCBSFRWXML As New TTXMLMessage.clsXMLMessage
                'get xml into dataset
                objTHEMEPROCBSFRWXML.FuncGetXMLString(strxml, ColnEntVar, dtsSch, StrErrMsg, ScrXmlSchema)

                'get values of operator and screen id and date and time
                Dim strMnuId As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim struserid As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                Dim strlogdate As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                Dim strlogdatetime As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                strLang = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


                If strldtRet(0) = "0" Then


                    strldtRet(0) = "0"
                    'to store IntResult values to send validated values in xml
                    strldtRet(1) = StrErrMsg
                    strldtRet(1) = objTHEMEPROCBSFRWXML.FuncSetXMLString(ColnEntVar, dtsSch, StrErrMsg)

                End If
                If strldtRet(0) = "0" Then
                    StrRet(0) = "0"

                Else
                    StrRet(0) = "-1"

                End If
                StrRet(1) = objTHEMEPROCBSFRWXML.FuncSetXMLString(ColnEntVar, dtsSch, StrErrMsg)
                Return StrRet
            Catch ex As Exception
                Throw
            End Try
        End Function
#End Region
#Region "FnRecordValdtion "
        ''' <summary>
        ''' When evMnuId is empty, this fails if the first row's maturity date is before the
        ''' business date (evBusnsDt). No message is appended; only the code in slot 0 changes. For
        ''' DM14 and any other menu ID no check runs.
        ''' </summary>
        Public Function FnRecordValdtion(ByVal strxml As String) As String()
            Try
                'initializing variables
                IntResult = -1
                StrLclRet(0) = "-1"

                dsDep = New DataSet
                objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema) 'get xml into dataset

                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

                If strMnuID = "" Then

                    If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                        ' Convert.ToDateTime parses with the current culture and throws on text it
                        ' cannot read. It is compared with the business date evBusnsDt. A
                        ' maturity date equal to it passes, and one of the day before gives "0".
                        If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                            StrLclRet(0) = "0"
                        End If
                    End If

                    'if the condition is not satisfied then error
                    If StrLclRet(0) = "0" Then
                        IntResult = 0
                    End If
                ElseIf strMnuID = "DM14" Then
                End If

                'to assign validated values to function
                StrRet(0) = IntResult
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)


                Return StrRet
            Catch ex As Exception
                Throw
            End Try
        End Function
#End Region

#Region "FnBuildHdrXML"

        ''' <summary>
        ''' Turns the business XML into a DataSet whose first table has one row per header, keyed by
        ''' the fields below.
        ''' </summary>
        Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As System.Data.DataSet

            Try
                ' FnKeyFieldValdtion reads these three columns by name from each returned row, so
                ' they must stay in this list.
                Dim strPKFields As String = "BrID,PrdID,AcctID"
                Dim intHdrCount As Integer
                intHdrCount = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
                Dim strBussXMl As String
                strBussXMl = objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strPKFields, strOprBrID, "", "", "")
                Return objTDll.FnXMLToDS(strBussXMl, "")


            Catch ex As Exception
                Throw

            End Try
        End Function

#End Region


        Public Property ScrXmlCaption() As String
            Get

            End Get
            Set(ByVal value As String)
            End Set
        End Property
    End Class
End Namespace
