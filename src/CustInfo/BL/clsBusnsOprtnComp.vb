Namespace CustInfo.BL
    ''' <summary>
    ''' Business operations that the screens share.
    ''' </summary>
    Public Class clsBusnsOprtnComp
        ''' <summary>
        ''' The header XML of the fields strHdrFlds names (comma-separated, e.g. "BrID,PrdID,AcctID"),
        ''' read from the business XML: one HEADER row per distinct set of their values among the
        ''' business XML's records (the elements that carry any of the fields as children), a field
        ''' that a record lacks as "". The XML schema is written inline, so that FnXMLToDS gives the
        ''' table with these columns even when there is no record. The header depends on neither
        ''' the session nor the operating branch; the last three arguments, "" from every caller,
        ''' are not used.
        ''' </summary>
        Public Function FnGenHdrDetails(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strHdrFlds As String, ByVal strOprBrID As String,
                                        Optional ByVal strArg5 As String = "", Optional ByVal strArg6 As String = "", Optional ByVal strArg7 As String = "") As String
            Dim arrFlds() As String = strHdrFlds.Split(","c).Select(Function(strFld) strFld.Trim()).ToArray()
            Dim dtHdr As New DataTable("HEADER")
            For Each strFld As String In arrFlds
                dtHdr.Columns.Add(strFld)
            Next
            For Each xmlRec As XElement In XElement.Parse(strBsnsXML).DescendantsAndSelf().Where(Function(x) x.Elements().Any(Function(f) arrFlds.Contains(f.Name.LocalName)))
                dtHdr.Rows.Add(arrFlds.Select(Function(strFld) If(xmlRec.Element(strFld)?.Value, "")).ToArray())
            Next
            Dim dsHdr As New DataSet("HDRDETAILS")
            dsHdr.Tables.Add(dtHdr.DefaultView.ToTable(True, arrFlds))
            Dim swHdr As New IO.StringWriter
            dsHdr.WriteXml(swHdr, XmlWriteMode.WriteSchema)
            Return swHdr.ToString()
        End Function
    End Class
End Namespace
