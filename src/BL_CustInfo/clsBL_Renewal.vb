' Runs checks on an XML request, each function parsing the message with the ScrXmlSchema schema
' into header entries and a DataSet before answering with a String array. FnKeyvaldtn does no
' check of its own and loads the header entries into fields, FnChkExists also reads the TBLCONTROL
' keys, and FnChkSum passes TBLCONTROL's CheckSum and a customer id to clsDAL_CustomerMaster and
' turns found rows into V091 unless overriding is allowed. Element 0 of an array built here is "0"
' when a message was appended and "-1" otherwise. Header values and strerrmsg are fields, so they
' persist between calls on one instance.
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
Imports WELNONO.DAL_WELNONO.clsWELNONO
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONO.BL_CustInfo
Imports WELNONO.CUS.DAL.clsDAL_CusComFunctions
Namespace BL_CustInfo
    Public Class ClsBL_Renewal
#Region "Defining Variables and Object"
        Private objErr As WELNONOFRW.FRW.TTErrorHandler.ErrorHandler = New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
        Private objDAL As WELNONO.DAL_CustInfo.clsDAL_CustomerMaster = New WELNONO.DAL_CustInfo.clsDAL_CustomerMaster
        Private P_CnStr As String
        Private _ScrXmlSchema As String
        Private P_strType As String
        Private ObjWELNONO As WELNONO.DAL_WELNONO.clsWELNONO = New WELNONO.DAL_WELNONO.clsWELNONO
        Private objxml As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        ''' <summary>
        ''' Message text handed into every parse and into each rebuilt XML; it is appended to but
        ''' never reset by these functions, so it outlives a single call.
        ''' </summary>
        Private strerrmsg As String
        Private objWELNONOGEN As WELNONO.WELNONOGEN.clsWELNONOGEN = New WELNONO.WELNONOGEN.clsWELNONOGEN
        Private strScreen As String
        Private strcrtdby As String
        Private strcrtddt As String
        Private intResult As Integer
        Private struniqueid As String
        Private mode As String
        Private ObjTTdll As WELNONOFRW.FRW.TTDeveloper.StrManip = New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private strlang As String
        Private objdalcom As WELNONO.CUS.DAL.clsDAL_CusComFunctions = New WELNONO.CUS.DAL.clsDAL_CusComFunctions
        Private dsxml As DataSet
        Private strscreenxml As String
        Private intA As Integer
        Private _ScrXmlCaption As String
        Private strCrtdDtTime As String
#End Region
#Region "Class Properties"
        ''' <summary>
        ''' Schema passed to FuncGetXMLString in all three functions; Nothing until assigned.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property
        ''' <summary>
        ''' Parses the message and stores menu, user, log date, time, language and operation tag in
        ''' fields, then returns "-1" with the rebuilt XML; no branch or key check is made and
        ''' TBLCONTROL is not touched.
        ''' </summary>
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            Dim objcol() As Collection
            Dim ds As DataSet
            Dim I As Int32
            Dim strAccessCode As String = ""
            Dim strAccType As String = ""
            Dim ErrStatus() As String
            Dim ErrMsg As String
            Dim arrResult() As String

            Try
                ds = New DataSet()
                arrResult = New String(2) {}
                ' Three elements, 0 to 2, all Nothing; element 2 of the result is never set.
                ErrStatus = New String(2) {}

                objxml.FuncGetXMLString(strxml, objcol, ds, strerrmsg, _ScrXmlSchema)

                strScreen = objWELNONOGEN.FnRtnEntColValue(objcol, "evMnuId")
                strcrtdby = objWELNONOGEN.FnRtnEntColValue(objcol, "evUsrId")
                strcrtddt = objWELNONOGEN.FnRtnEntColValue(objcol, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(objcol, "evDateTime")
                strlang = objWELNONOGEN.FnRtnEntColValue(objcol, "evUsrBrwLang")
                mode = objWELNONOGEN.FnRtnEntColValue(objcol, "evOprtnTag")

                If ErrStatus(0) = "0" Then
                    arrResult(0) = "0"
                Else
                    arrResult(0) = "-1"
                End If

                ' The XML is rebuilt from objcol, ds and strerrmsg, so a message already in
                ' strerrmsg is carried back.
                arrResult(1) = objxml.FuncSetXMLString(objcol, ds, strerrmsg)

                Return arrResult

            Catch ex As Exception
                ' Bare Throw passes the original exception on with its stack trace.
                Throw
            End Try
        End Function
        ''' <summary>
        ''' Parses the message, loads the header entries into fields and reads BrID, PrdID and
        ''' AccountID from TBLCONTROL's first row, then returns a flag and the rebuilt XML.
        ''' </summary>
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
            Dim objcol() As Collection
            Dim ds As DataSet
            Dim I As Int32
            Dim strAccessCode As String = ""
            Dim strAccType As String = ""
            Dim BrId As String
            Dim PrdId As String
            Dim AccountId As String
            Dim ErrStatus() As String
            Dim ErrMsg As String
            Dim arrResult() As String

            Try
                ds = New DataSet()
                arrResult = New String(2) {}
                ErrStatus = New String(2) {}
                objxml.FuncGetXMLString(strxml, objcol, ds, strerrmsg, _ScrXmlSchema)

                strScreen = objWELNONOGEN.FnRtnEntColValue(objcol, "evMnuId")
                strcrtdby = objWELNONOGEN.FnRtnEntColValue(objcol, "evUsrId")
                strcrtddt = objWELNONOGEN.FnRtnEntColValue(objcol, "evLogDt")
                strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(objcol, "evDateTime")
                strlang = objWELNONOGEN.FnRtnEntColValue(objcol, "evUsrBrwLang")
                mode = objWELNONOGEN.FnRtnEntColValue(objcol, "evOprtnTag")

                ' These reads throw when TBLCONTROL is absent (Tables returns Nothing), empty or
                ' holds DBNull in a key column; the exception is rethrown.
                BrId = ds.Tables("TBLCONTROL").Rows(0)("BrID")
                PrdId = ds.Tables("TBLCONTROL").Rows(0)("PrdID")
                AccountId = ds.Tables("TBLCONTROL").Rows(0)("AccountID")

                If ErrStatus(0) = "0" Then
                    ErrStatus(0) = "0"
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                    ErrStatus(1) = strerrmsg
                    ErrStatus(1) = objxml.FuncSetXMLString(objcol, ds, strerrmsg)
                End If
                If ErrStatus(0) = "0" Then
                    arrResult(0) = "0"
                Else
                    arrResult(0) = "-1"
                End If

                arrResult(1) = objxml.FuncSetXMLString(objcol, ds, strerrmsg)
                Return arrResult

            Catch ex As Exception
                Throw
            End Try
        End Function
#End Region
#Region "Check Sum Function"
        ''' <summary>
        ''' Sends TBLCONTROL's CheckSum with strUniqueid and cusid to FuncCUS_sSelCheckSum and
        ''' returns that call's array, changed only when override is off and its element 1 holds
        ''' rows.
        ''' </summary>
        Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
            Dim objcol() As Collection
            Dim ds As DataSet
            Dim dsEX As DataSet
            Dim I As Int32
            Dim chksum As String
            Dim ErrStatus() As String
            Dim ErrMsg As String
            Dim arrResult() As String
            Try
                ds = New DataSet()
                dsEX = New DataSet()
                arrResult = New String(2) {}
                ErrStatus = New String(2) {}
                objxml.FuncGetXMLString(strxml, objcol, ds, strerrmsg, _ScrXmlSchema)
                chksum = ds.Tables("TBLCONTROL").Rows(0)("CheckSum")

                ' The DAL array replaces the three-slot local, so the result's size comes from it;
                ' it needs an element 1 for the test below.
                ErrStatus = objDAL.FuncCUS_sSelCheckSum(strUniqueid, chksum, cusid)
                ' Nothing and "" compare equal in VB, so either value gives "-1" without parsing.
                If ErrStatus(1) <> "" Then
                    dsEX = ObjTTdll.FnXMLToDS(ErrStatus(1), "")
                    If AllowOverride = False Then
                        If dsEX.Tables.Count > 0 Then
                            ' E.g. the DAL gives {"x", rowsXml} with two rows and override off:
                            ' result {"0", XML rebuilt with V091}; with no rows, {"-1", rowsXml}.
                            If dsEX.Tables(0).Rows.Count > 0 Then
                                ErrStatus(0) = "0"
                                ' V091 is filed under BREXCEPTIONS and read in fixed en-US, as
                                ' this function reads no header language.
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")
                                ErrStatus(1) = strerrmsg
                                ErrStatus(1) = objxml.FuncSetXMLString(objcol, ds, strerrmsg)
                            Else
                                ErrStatus(0) = "-1"
                            End If
                        Else
                            ErrStatus(0) = "-1"
                        End If
                    Else
                        ' Override on returns the DAL array as received, without V091.
                        If AllowOverride = True Then
                            Return ErrStatus
                        Else
                            ErrStatus(0) = "-1"
                        End If
                    End If
                Else
                    ErrStatus(0) = "-1"
                End If
                Return ErrStatus
            Catch ex As Exception
                Throw
            End Try
        End Function
#End Region
#Region "Class Property"
        Public Property ScrXmlCaption() As String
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
