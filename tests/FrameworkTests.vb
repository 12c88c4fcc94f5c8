Imports WELNONOFRW.FRW.TTXMLMessage

''' <summary>
''' The rules every screen rests on: the screen XML, its messages and captions, and the branch check.
''' </summary>
Public Class FrameworkTests
    <Fact>
    Public Sub ScreenXMLRoundTripKeepsFieldsTablesAndMessages()
        Dim objXML As New clsXMLMessage
        Dim arrColl() As Collection = Nothing
        Dim dsXML As DataSet = Nothing
        Dim strErrMsg As String = Nothing
        ' The inline schema types TBLCONTROL's Amt as xs:decimal, so the DataSet column comes out
        ' as Decimal instead of text.
        Dim strSchema As String = "<xs:schema id='SCREEN' xmlns:xs='http://www.w3.org/2001/XMLSchema' xmlns:msdata='urn:schemas-microsoft-com:xml-msdata'>" &
            "<xs:element name='SCREEN' msdata:IsDataSet='true'><xs:complexType><xs:choice maxOccurs='unbounded'><xs:element name='TBLCONTROL'>" &
            "<xs:complexType><xs:sequence><xs:element name='Amt' type='xs:decimal'/></xs:sequence></xs:complexType></xs:element>" &
            "</xs:choice></xs:complexType></xs:element></xs:schema>"
        ' FuncGetXMLString fills the three outputs that start as Nothing: the EVENT fields into
        ' arrColl, the tables into dsXML and the message text into strErrMsg.
        objXML.FuncGetXMLString("<SCREEN><EVENT><evMnuId>M1</evMnuId></EVENT><TBLCONTROL><Amt>12.50</Amt></TBLCONTROL>" &
                                "<ERRMSG><MSG><ERRORNO>V001</ERRORNO></MSG></ERRMSG></SCREEN>", arrColl, dsXML, strErrMsg, strSchema)
        Assert.Equal("M1", New WELNONOGEN.clsWELNONOGEN().FnRtnEntColValue(arrColl, "evMnuId"))
        ' A field absent from EVENT reads back as an empty string, not Nothing.
        Assert.Equal("", New WELNONOGEN.clsWELNONOGEN().FnRtnEntColValue(arrColl, "evUsrId"))
        Assert.Equal(GetType(Decimal), dsXML.Tables("TBLCONTROL").Columns("Amt").DataType)

        ' The pipe-separated values fill the placeholders in order, "End" into {0} and "Start"
        ' into {1}, giving "End after Start".
        strErrMsg = objXML.FuncAppendMessage(strErrMsg, "V004", "VALIDATION", clsXMLMessage.FnAssgnMsgParam("End|Start", "{0} after {1}"))
        Dim xmlOut As XElement = XElement.Parse(objXML.FuncSetXMLString(arrColl, dsXML, strErrMsg))
        Assert.Equal("M1", xmlOut.Element("EVENT").Element("evMnuId").Value)
        ' The text "12.50" survives the decimal column with its trailing zero.
        Assert.Equal("12.50", xmlOut.Element("TBLCONTROL").Element("Amt").Value)
        ' The input's V001 is kept and the appended V004 follows it.
        Assert.Equal({"V001", "V004"}, FnMsgNos(xmlOut.ToString()))
        Assert.Equal("End after Start", xmlOut.Element("ERRMSG").Elements("MSG").Last().Element("TEXT").Value)
    End Sub

    <Fact>
    Public Sub CaptionIsFoundWhateverTheCase()
        ' Table and column names match whatever their case; an unknown column or empty caption XML
        ' yields "".
        Assert.Equal("Branch", clsXMLMessage.FnReadCaption(CAPTIONS, "cus_tcusmst", "BRID"))
        Assert.Equal("", clsXMLMessage.FnReadCaption(CAPTIONS, "CUS_tCusMst", "Unknown"))
        Assert.Equal("", clsXMLMessage.FnReadCaption("", "CUS_tCusMst", "BrID"))
    End Sub

    <Fact>
    Public Sub BranchIsValidForItselfOrWhereTheMenuIsGranted()
        FnNewDB()
        FnAddRow("SAM_tBrMst", "BrID", "001")
        FnAddRow("SAM_tBrMst", "BrID", "002")
        ' The access row lets operating branch 001 work on branch 002, but only under menu M1.
        FnAddRow("SAM_tBrAccess", "OprBrID", "001", "BrID", "002", "MnuID", "M1")
        Dim objSAM As New DAL_SAMCommon
        Assert.True(objSAM.FnIsValidBrId("U1", "001", "001", "M1"))
        Assert.True(objSAM.FnIsValidBrId("U1", "002", "001", "M1"))
        Assert.False(objSAM.FnIsValidBrId("U1", "002", "001", "M2"))
        ' The grant runs one way: operating branch 002 has no row for branch 001.
        Assert.False(objSAM.FnIsValidBrId("U1", "001", "002", "M1"))
        ' A branch counts for itself only if it exists in SAM_tBrMst; 009 is not seeded.
        Assert.False(objSAM.FnIsValidBrId("U1", "009", "009", "M1"))
    End Sub
End Class
