''' <summary>
''' The screen XML of the customer detail screens (income, expenses, preferred investments, other
''' banks, share account) and their captions.
''' </summary>
Friend Module CustDetailXML
    Friend Const DETAIL_CAPTIONS As String = "<CAPTIONS><CUS_tSrcofIncome><CusId>Customer</CusId></CUS_tSrcofIncome>" &
        "<CUS_tExpenses><CusId>Customer</CusId></CUS_tExpenses><CUS_tOthBnkAcct><CusId>Customer</CusId></CUS_tOthBnkAcct>" &
        "<CUS_tMemPrefInvestments><CusId>Customer</CusId><InvShrtDescr>Investment</InvShrtDescr></CUS_tMemPrefInvestments>" &
        "<SAM_tAddDetl><AssetType>Asset type</AssetType></SAM_tAddDetl>" &
        "<CUS_tShrAcctMst><BrId>Branch</BrId><CusId>Customer</CusId><AcType>Account type</AcType></CUS_tShrAcctMst></CAPTIONS>"

    ''' <summary>
    ''' A record of customer strCusID in the screen's table strTable (with the further fields
    ''' given), posted from operating branch 001 for the customer's branch 001.
    ''' </summary>
    Friend Function FnDetailXML(ByVal strTable As String, ByVal strCusID As String, ByVal ParamArray xmlMore() As XElement) As String
        Return <SCREEN>
                   <EVENT><evMnuId>CUS07</evMnuId><evUsrId>U1</evUsrId><evUsrBrwLang>en-US</evUsrBrwLang></EVENT>
                   <TBLCONTROL><OprBrID>001</OprBrID></TBLCONTROL>
                   <CUS_tCusMst><BrID>001</BrID></CUS_tCusMst>
                   <%= New XElement(strTable, New XElement("CusId", strCusID), xmlMore) %>
               </SCREEN>.ToString()
    End Function

    ''' <summary>
    ''' A grid of one column posted as the text of Address_GrdXml in the element strHolder.
    ''' </summary>
    Friend Function FnGridXML(ByVal strHolder As String, ByVal strCol As String, ByVal ParamArray arrValues() As String) As String
        Dim strGrid As String = New XElement("ROWS", arrValues.Select(Function(v) New XElement("ROW", New XElement(strCol, v)))).ToString()
        Return <SCREEN>
                   <EVENT><evMnuId>CUS07</evMnuId><evUsrId>U1</evUsrId><evUsrBrwLang>en-US</evUsrBrwLang></EVENT>
                   <<%= strHolder %>><Address_GrdXml><%= strGrid %></Address_GrdXml></>
               </SCREEN>.ToString()
    End Function
End Module
