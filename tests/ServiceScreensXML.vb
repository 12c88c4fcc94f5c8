''' <summary>
''' The screen XML of the service, loan revaluation, refinance, link-letter and salary-link
''' screens: the usual ev header fields of user U1 at branch 001 on menu M1, then the screen's own
''' table elements.
''' </summary>
Friend Module ServiceScreensXML
    Friend Function FnScreenXML(ByVal strTables As String) As String
        Return "<SCREEN><EVENT><evMnuId>M1</evMnuId><evUsrId>U1</evUsrId><evBrId>001</evBrId><evUsrBrwLang>en-US</evUsrBrwLang>" &
            "<evOprtnTag>N</evOprtnTag><evDateTime>2026-12-15 10:00</evDateTime></EVENT>" & strTables & "</SCREEN>"
    End Function
End Module
