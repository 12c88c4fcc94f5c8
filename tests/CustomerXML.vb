''' <summary>
''' The customer master's screen XML and the rows it is checked against, shared by the screens
''' that repeat the customer master's checks.
''' </summary>
Friend Module CustomerXML
    Friend Const CAPTIONS As String = "<CAPTIONS><CUS_tCusMst><BrID>Branch</BrID><CusID>Customer</CusID><ConstCode>Constitution</ConstCode>" &
        "<IntroducerID>Introducer</IntroducerID><EmpId>Staff</EmpId></CUS_tCusMst><CUS_tMemTypes><IdShrtDescr>ID proof</IdShrtDescr></CUS_tMemTypes>" &
        "<TBLCONTROL><StrtDt>Start date</StrtDt><EndDt>End date</EndDt></TBLCONTROL></CAPTIONS>"

    ''' <summary>
    ''' Branch 001, product P1, constitution 01 (Individual), constituent K1, identity PAN,
    ''' employee E1 and customer C1 of branch 001 with checksum CS1.
    ''' </summary>
    Friend Sub FnSeedCustomer()
        FnNewDB()
        FnAddRow("SAM_tBrMst", "BrID", "001", "BrName", "Main")
        FnAddRow("SAM_tPrdMst", "PrdID", "P1")
        FnAddRow("CUS_tConstitution", "ConstCode", "01", "ConstType", "Individual")
        FnAddRow("CUS_tConstituent", "ConsCode", "K1")
        FnAddRow("CUS_tIdentities", "ShrtDescr", "PAN")
        FnAddRow("PAY_tEmpMst", "EmpId", "E1")
        FnAddRow("CUS_tCusMst", "CusID", "C1", "BrID", "001", "CheckSum", "CS1")
    End Sub

    ''' <summary>
    ''' A member customer of branch 001, introduced by C1, staff E1, with a PAN ID proof: it
    ''' passes every check for a new customer (NC) unless a value is changed; an empty ID proof
    ''' leaves the grid empty.
    ''' </summary>
    Friend Function FnCusXML(ByVal strMode As String, Optional ByVal strBrID As String = "001", Optional ByVal strCusID As String = "C2",
                             Optional ByVal strConstCode As String = "01", Optional ByVal strIDProof As String = "PAN",
                             Optional ByVal strDOB As String = "1990-05-01") As String
        Return <SCREEN>
                   <EVENT><evMnuId>CUS01</evMnuId><evUsrId>U1</evUsrId><evLogDt>2026-12-15</evLogDt><evDateTime>2026-12-15 10:00</evDateTime>
                       <evUsrBrwLang>en-US</evUsrBrwLang><evOprtnTag><%= strMode %></evOprtnTag></EVENT>
                   <TBLCONTROL><OprBrId>001</OprBrId><Address>1 Main Road</Address><BusnsDate>2026-12-15</BusnsDate></TBLCONTROL>
                   <CUS_tCusMst><BrID><%= strBrID %></BrID><CusID><%= strCusID %></CusID><ConstCode><%= strConstCode %></ConstCode>
                       <CustomerType>Member</CustomerType><IntroducerID>C1</IntroducerID><IntroBrID>001</IntroBrID><DOB><%= strDOB %></DOB>
                       <WhetherStaff>TS</WhetherStaff><EmpId>E1</EmpId><CheckSum>CS1</CheckSum></CUS_tCusMst>
                   <CUS_tShrAcctMst><Constituent>K1</Constituent><PrdID>P1</PrdID></CUS_tShrAcctMst>
                   <CUS_tMemTypes><Description_GrdXml><%= If(strIDProof = "", "", "<ROWS><ROW><IdShrtDescr>" & strIDProof & "</IdShrtDescr></ROW></ROWS>") %></Description_GrdXml></CUS_tMemTypes>
               </SCREEN>.ToString()
    End Function
End Module
