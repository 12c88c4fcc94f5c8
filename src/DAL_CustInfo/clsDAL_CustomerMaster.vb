Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

Namespace DAL_CustInfo
    ''' <summary>
    ''' The customer master's lookups. Element 0 of each result is "-1" when the check passed and
    ''' "0" when it failed.
    ''' </summary>
    Public Class clsDAL_CustomerMaster
        Public Function FunCusIDChk(ByVal strUniqueID As String, ByVal strCusID As String) As String()
            Return New CUS.DAL.clsDAL_CusComFunctions().FuncIsValidCusID(strUniqueID, strCusID)
        End Function

        Public Function FuncIsValidProduct(ByVal strUniqueID As String, ByVal strPrdID As String) As String()
            Return FnStatus(FnHasRows("SELECT PrdID FROM SAM_tPrdMst WHERE PrdID = @p0", strPrdID))
        End Function

        ''' <summary>
        ''' Each row of the ID-proof grid XML must name an identity of CUS_tIdentities in
        ''' IdShrtDescr. Returns "1" and XML rows of ERRORNO, CTRL and VALUE for the rows that do
        ''' not, "-1" when all do.
        ''' </summary>
        Public Function FuncIsValidIDProof(ByVal strUniqueID As String, ByVal strIDProofXML As String) As String()
            Dim xmlErrors As New XElement("ERRORS")
            For Each dtGrid As DataTable In New StrManip().FnXMLToDS(strIDProofXML).Tables
                For Each drGrid As DataRow In dtGrid.Rows
                    If Not FnHasRows("SELECT ShrtDescr FROM CUS_tIdentities WHERE ShrtDescr = @p0", drGrid("IdShrtDescr")) Then
                        xmlErrors.Add(New XElement("ERROR", New XElement("ERRORNO", "V002"), New XElement("CTRL", "IdShrtDescr"), New XElement("VALUE", drGrid("IdShrtDescr"))))
                    End If
                Next
            Next
            If xmlErrors.HasElements Then Return New String() {"1", xmlErrors.ToString(), ""}
            Return FnStatus(True)
        End Function

        ''' <summary>
        ''' "0" when a customer with this branch and ID already exists.
        ''' </summary>
        Public Function Fn_schkExists(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCusID As String) As String()
            Return FnStatus(Not FnHasRows("SELECT CusID FROM CUS_tCusMst WHERE BrID = @p0 AND CusID = @p1", strBrID, strCusID))
        End Function

        ''' <summary>
        ''' Element 1 is the XML of the other customers with this checksum, "" when there are none.
        ''' </summary>
        Public Function FuncCUS_sSelCheckSum(ByVal strUniqueID As String, ByVal strCheckSum As String, ByVal strCusID As String) As String()
            Dim dsSame As DataSet = New DataAccess().FnGetDataSet("SELECT CusID, BrID FROM CUS_tCusMst WHERE CheckSum = @p0 AND CusID IS NOT @p1", strCheckSum, strCusID)
            Return FnStatus(True, If(dsSame.Tables(0).Rows.Count = 0, "", New StrManip().FnDSToXML(dsSame)))
        End Function

        ''' <summary>
        ''' Element 1 is the constitution's type, such as "Individual".
        ''' </summary>
        Public Function FuncConstTypeValidation(ByVal strUniqueID As String, ByVal strConstCode As String) As String()
            Dim dsConst As DataSet = New DataAccess().FnGetDataSet("SELECT ConstType FROM CUS_tConstitution WHERE ConstCode = @p0", strConstCode)
            If dsConst.Tables(0).Rows.Count = 0 Then Return FnStatus(False)
            Return FnStatus(True, dsConst.Tables(0).Rows(0)("ConstType").ToString())
        End Function

        ''' <summary>
        ''' The introducer must be a customer of the introducer's branch.
        ''' </summary>
        Public Function FuncIsValidIntroId(ByVal strUniqueID As String, ByVal strIntroID As String, ByVal strIntroBrID As String) As String()
            Return FnStatus(FnHasRows("SELECT CusID FROM CUS_tCusMst WHERE CusID = @p0 AND BrID = @p1", strIntroID, strIntroBrID))
        End Function

        Public Function FuncIsValidEmpId(ByVal strUniqueID As String, ByVal strEmpID As String) As String()
            Return FnStatus(FnHasRows("SELECT EmpId FROM PAY_tEmpMst WHERE EmpId = @p0", strEmpID))
        End Function
    End Class
End Namespace
