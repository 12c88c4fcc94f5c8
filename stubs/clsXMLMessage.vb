' Stand-in for the WELNONOFRW framework assembly's screen XML class, which this repository lacks.
' A screen posts one XML document: an EVENT element with the ev header fields, one element per
' table row, and an ERRMSG element with the messages built up so far.
Namespace WELNONOFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage

        ''' <summary>
        ''' Reads the screen XML into one Collection ("Name", "Value") per ev header field and a
        ''' DataSet of its tables, read with the screen's XML schema when one is given. The
        ''' messages already on the XML come back in strErrMsg.
        ''' </summary>
        Public Function FuncGetXMLString(ByVal strXML As String, ByRef arrNodeValueColl() As Collection, ByRef dsXML As DataSet, ByRef strErrMsg As String, Optional ByVal strXMLSchema As String = "") As String
            Dim lstColl As New List(Of Collection)
            For Each xmlField As XElement In FnSplitXML(strXML, dsXML, strErrMsg, strXMLSchema)
                Dim colNode As New Collection
                colNode.Add(xmlField.Name.LocalName, "Name")
                colNode.Add(xmlField.Value, "Value")
                lstColl.Add(colNode)
            Next
            arrNodeValueColl = lstColl.ToArray()
            Return strErrMsg
        End Function

        ''' <summary>
        ''' The same, with the ev header fields as the one row of a table EVENT in dsHeader.
        ''' </summary>
        Public Function FuncGetXMLString(ByVal strXML As String, ByRef dsHeader As DataSet, ByRef dsXML As DataSet, ByRef strErrMsg As String) As String
            Dim dtEvent As DataTable = dsHeader.Tables.Add("EVENT")
            Dim drEvent As DataRow = dtEvent.NewRow()
            For Each xmlField As XElement In FnSplitXML(strXML, dsXML, strErrMsg, "")
                dtEvent.Columns.Add(xmlField.Name.LocalName)
                drEvent(xmlField.Name.LocalName) = xmlField.Value
            Next
            dtEvent.Rows.Add(drEvent)
            Return strErrMsg
        End Function

        ' Fills dsXML with the tables and strErrMsg with the ERRMSG element; returns the ev fields.
        Private Function FnSplitXML(ByVal strXML As String, ByRef dsXML As DataSet, ByRef strErrMsg As String, ByVal strXMLSchema As String) As IEnumerable(Of XElement)
            Dim xmlRoot As XElement = XElement.Parse(strXML)
            Dim xmlErr As XElement = xmlRoot.Element("ERRMSG")
            strErrMsg = If(xmlErr Is Nothing, "", xmlErr.ToString(SaveOptions.DisableFormatting))
            Dim xmlTables As New XElement(xmlRoot.Name, xmlRoot.Elements().Where(Function(x) x.Name <> "EVENT" AndAlso x.Name <> "ERRMSG"))
            dsXML = New TTDeveloper.StrManip().FnXMLToDS(xmlTables.ToString(), strXMLSchema)
            dsXML.DataSetName = xmlRoot.Name.LocalName
            Return xmlRoot.Elements("EVENT").Elements()
        End Function

        ''' <summary>
        ''' Puts the ev header fields, the tables and the messages back into one screen XML.
        ''' </summary>
        Public Function FuncSetXMLString(ByVal arrNodeValueColl() As Collection, ByVal dsXML As DataSet, ByVal strErrMsg As String) As String
            Dim xmlRoot As New XElement(dsXML.DataSetName)
            Dim xmlEvent As New XElement("EVENT")
            For Each colNode As Collection In arrNodeValueColl
                xmlEvent.Add(New XElement(CStr(colNode("Name")), colNode("Value")))
            Next
            xmlRoot.Add(xmlEvent, XElement.Parse(dsXML.GetXml()).Elements())
            If strErrMsg <> "" Then xmlRoot.Add(XElement.Parse(strErrMsg))
            Return xmlRoot.ToString(SaveOptions.DisableFormatting)
        End Function

        ''' <summary>
        ''' Adds one message (number, type such as VALIDATION or PROCESS, text) inside the
        ''' ERRMSG element of strErrMsg and returns the whole ERRMSG element.
        ''' </summary>
        Public Function FuncAppendMessage(ByVal strErrMsg As String, ByVal objErrNo As Object, ByVal strType As String, ByVal strText As String, Optional ByVal strCtrl As String = "") As String
            Dim xmlErr As XElement = If(strErrMsg = "", New XElement("ERRMSG"), XElement.Parse(strErrMsg))
            xmlErr.Add(New XElement("MSG", New XElement("ERRORNO", CStr(objErrNo)), New XElement("TYPE", strType), New XElement("TEXT", strText)))
            Return xmlErr.ToString(SaveOptions.DisableFormatting)
        End Function

        ''' <summary>
        ''' The caption of a table's control from the screen's caption XML
        ''' (&lt;CAPTIONS&gt;&lt;Table&gt;&lt;Control&gt;caption&lt;/Control&gt;...), "" when it has none.
        ''' Names match whatever their case, as the screens write them both ways.
        ''' </summary>
        Public Shared Function FnReadCaption(ByVal strCaptionXML As String, ByVal strTable As String, ByVal strControl As String) As String
            If strCaptionXML = "" Then Return ""
            Dim xmlCaption As XElement = XElement.Parse(strCaptionXML).Elements().
                Where(Function(x) String.Equals(x.Name.LocalName, strTable, StringComparison.OrdinalIgnoreCase)).Elements().
                FirstOrDefault(Function(x) String.Equals(x.Name.LocalName, strControl, StringComparison.OrdinalIgnoreCase))
            Return If(xmlCaption Is Nothing, "", xmlCaption.Value)
        End Function

        ''' <summary>
        ''' Puts the parameters "first|second|..." into the places {0}, {1}, ... of the message.
        ''' </summary>
        Public Shared Function FnAssgnMsgParam(ByVal strParams As String, ByVal strMsg As String) As String
            Dim arrParams() As String = Split(strParams, "|")
            For intParam As Integer = 0 To arrParams.Length - 1
                strMsg = Replace(strMsg, "{" & intParam & "}", arrParams(intParam))
            Next
            Return strMsg
        End Function

        ''' <summary>
        ''' The text of a message number in the user's language, with the caption of the table's
        ''' control as its parameter.
        ''' </summary>
        Public Function FnGetMsg(ByVal objErrNo As Object, ByVal strLang As String, ByVal objCtrl As Object, ByVal strTable As String, ByVal strCaptionXML As String) As String
            Dim strMsg As String = New TTDeveloper.StrManip().FNReadResource(CStr(objErrNo), strLang, "MSG")
            Return FnAssgnMsgParam(FnReadCaption(strCaptionXML, strTable, CStr(objCtrl)), strMsg)
        End Function
    End Class
End Namespace
