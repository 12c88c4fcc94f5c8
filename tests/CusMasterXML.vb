''' <summary>
''' The screen XML and captions of the customer reference masters (src/CUS/BL).
''' </summary>
Friend Module CusMasterXML
    Friend Const MASTER_CAPTIONS As String = "<CAPTIONS><CUS_tConstitution><ConstCode>Constitution</ConstCode></CUS_tConstitution>" &
        "<CUS_tConstituent><ConsCode>Constituent</ConsCode></CUS_tConstituent><CUS_tIdentities><ShrtDescr>Identity</ShrtDescr></CUS_tIdentities>" &
        "<CUS_tImg><ImgType>Image type</ImgType></CUS_tImg><CUS_tVehicleMst><ShrtDescr>Vehicle</ShrtDescr></CUS_tVehicleMst>" &
        "<CUS_tRelnType><RelnType>Relationship</RelnType></CUS_tRelnType>" &
        "<SAM_tCustDirectorAcctLink><BrID>Branch</BrID><CusID>Customer</CusID></SAM_tCustDirectorAcctLink></CAPTIONS>"

    ''' <summary>
    ''' A master screen posting one row of its table with one column.
    ''' </summary>
    Friend Function FnMasterXML(ByVal strTable As String, ByVal strCol As String, ByVal strValue As String) As String
        Return <SCREEN>
                   <EVENT><evMnuId>CUS02</evMnuId><evUsrId>U1</evUsrId><evUsrBrwLang>en-US</evUsrBrwLang><evOprtnTag>N</evOprtnTag></EVENT>
                   <<%= strTable %>><<%= strCol %>><%= strValue %></></>
               </SCREEN>.ToString()
    End Function

    ''' <summary>
    ''' XML on one line, to compare a returned record.
    ''' </summary>
    Friend Function FnFlat(ByVal strXML As String) As String
        Return XElement.Parse(strXML).ToString(SaveOptions.DisableFormatting)
    End Function
End Module
