''' <summary>
''' The screen XML of the screens whose keys and checksum sit in TBLCONTROL (branch detail, asset,
''' broker, investment, ledger, depreciation, purchase and renewal screens).
''' </summary>
Friend Module TblControlXML
    ''' <summary>
    ''' A new entry (N) of branch 001 operated from 001, with every key that one of these screens
    ''' reads and the checksum CS1 that FnSeedCustomer gives customer C1.
    ''' </summary>
    Friend Function FnTblControlXML() As String
        Return <SCREEN>
                   <EVENT><evMnuId>INV01</evMnuId><evUsrId>U1</evUsrId><evLogDt>2026-12-15</evLogDt><evDateTime>2026-12-15 10:00</evDateTime>
                       <evUsrBrwLang>en-US</evUsrBrwLang><evOprtnTag>N</evOprtnTag></EVENT>
                   <TBLCONTROL><BrID>001</BrID><OprBrId>001</OprBrId><PrdID>P1</PrdID><AccountID>A1</AccountID><AssetCode>AS1</AssetCode>
                       <LedgerCode>L1</LedgerCode><FundCode>F1</FundCode><DepreCode>D1</DepreCode><CheckSum>CS1</CheckSum></TBLCONTROL>
               </SCREEN>.ToString()
    End Function
End Module
