''' <summary>
''' The screen XML of the account-opening screens, whose TBLCONTROL.BOXML business XML holds the
''' headers of branch, product and account that they check, and the rows they are checked against.
''' </summary>
Friend Module AcctHdrXML
    ''' <summary>
    ''' Branches 001 (the operator's) and 002, product P1 (Savings), account A1 of 001/P1 and A2 of
    ''' 002/P1; no grant lets 001 act on 002.
    ''' </summary>
    Friend Sub FnSeedAcctHdr()
        FnNewDB()
        FnAddRow("SAM_tBrMst", "BrID", "001", "BrName", "Main")
        FnAddRow("SAM_tBrMst", "BrID", "002", "BrName", "North")
        FnAddRow("SAM_tPrdMst", "PrdID", "P1", "PrdName", "Savings")
        FnAddRow("SAM_tAcctMst", "BrID", "001", "PrdID", "P1", "AcctID", "A1")
        FnAddRow("SAM_tAcctMst", "BrID", "002", "PrdID", "P1", "AcctID", "A2")
    End Sub

    ''' <summary>
    ''' A screen XML of menu strMnuID whose business XML has one record per header "BrID|PrdID|AcctID";
    ''' its first table carries the maturity date strMatDt.
    ''' </summary>
    Friend Function FnAcctXML(ByVal strMnuID As String, ByVal strMatDt As String, ByVal ParamArray arrHdrs() As String) As String
        Dim xmlBsns As New XElement("BOXML", arrHdrs.Select(Function(strHdr) Split(strHdr, "|")).Select(
            Function(arrKey) <DEP_tAcct><BrID><%= arrKey(0) %></BrID><PrdID><%= arrKey(1) %></PrdID><AcctID><%= arrKey(2) %></AcctID><Amount>100</Amount></DEP_tAcct>))
        Return <SCREEN>
                   <EVENT><evMnuId><%= strMnuID %></evMnuId><evUsrId>U1</evUsrId><evBusnsDt>2026-12-15</evBusnsDt><evUsrBrwLang>en-US</evUsrBrwLang></EVENT>
                   <DEP_tAcct><MatDt><%= strMatDt %></MatDt></DEP_tAcct>
                   <TBLCONTROL><OprBrId>001</OprBrId><HdrCnt><%= arrHdrs.Length %></HdrCnt><BOXML><%= xmlBsns.ToString() %></BOXML></TBLCONTROL>
               </SCREEN>.ToString()
    End Function
End Module
