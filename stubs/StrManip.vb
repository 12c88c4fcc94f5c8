' Stand-in for the WELNONOFRW framework assembly's string and resource helper, which this
' repository lacks.
Namespace WELNONOFRW.FRW.TTDeveloper
    Public Class StrManip

        ''' <summary>
        ''' The text of a message from the resource file RESOURCE.LANG.xml beside the program
        ''' (&lt;MSG&gt;&lt;V001&gt;text&lt;/V001&gt;...), the en-US file when the language has
        ''' none; "" for an unknown message.
        ''' </summary>
        Public Function FNReadResource(ByVal strMsgNo As String, ByVal strLang As String, ByVal strResource As String) As String
            Dim strFile As String = Path.Combine(AppContext.BaseDirectory, strResource & "." & strLang & ".xml")
            If Not File.Exists(strFile) Then strFile = Path.Combine(AppContext.BaseDirectory, strResource & ".en-US.xml")
            Dim xmlMsg As XElement = XElement.Load(strFile).Element(strMsgNo)
            Return If(xmlMsg Is Nothing, "", xmlMsg.Value)
        End Function

        ''' <summary>
        ''' Reads XML into a DataSet, with the given XML schema when there is one; empty XML (a grid
        ''' with nothing entered) gives an empty DataSet.
        ''' </summary>
        Public Function FnXMLToDS(ByVal strXML As String, Optional ByVal strXMLSchema As String = "") As DataSet
            Dim dsXML As New DataSet
            If strXMLSchema <> "" Then dsXML.ReadXmlSchema(New StringReader(strXMLSchema))
            If strXML <> "" Then dsXML.ReadXml(New StringReader(strXML))
            Return dsXML
        End Function

        Public Function FnDSToXML(ByVal dsXML As DataSet) As String
            Return dsXML.GetXml()
        End Function
    End Class
End Namespace
