Imports System.IO
Imports Microsoft.Data.Sqlite

''' <summary>
''' Makes a database from the shipped schema, adds a branch, a product and a customer, and prints
''' what the customer master screen answers for a good and for a bad customer.
''' </summary>
Module Program
    Sub Main()
        Dim strDB As String = Path.Combine(Path.GetTempPath(), "welnono-example.db")
        ' Deleting first gives the schema script an empty database on every run; File.Delete does
        ' nothing when the file is absent.
        File.Delete(strDB)
        ' The path goes into WELNONO_DB before the screen object below is created and checked.
        Environment.SetEnvironmentVariable("WELNONO_DB", strDB)
        Using conDB As New SqliteConnection("Data Source=" & strDB)
            conDB.Open()
            Dim cmdSQL As SqliteCommand = conDB.CreateCommand()
            ' The schema script and the three inserts run as one command, so the parameters added
            ' below serve every statement in it.
            cmdSQL.CommandText = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "WELNONO.sql")) &
                "INSERT INTO SAM_tBrMst (BrID, BrName) VALUES (@BrID, @BrName);" &
                "INSERT INTO SAM_tPrdMst (PrdID) VALUES (@PrdID);" &
                "INSERT INTO CUS_tCusMst (CusID, BrID, CheckSum) VALUES (@CusID, @BrID, @CheckSum);"
            ' The one @BrID value goes into both the branch row and the customer row, so C1
            ' belongs to branch 001, the same branch the screen XML names as BrID and OprBrId.
            cmdSQL.Parameters.AddWithValue("@BrID", "001")
            cmdSQL.Parameters.AddWithValue("@BrName", "Main branch")
            cmdSQL.Parameters.AddWithValue("@PrdID", "P1")
            cmdSQL.Parameters.AddWithValue("@CusID", "C1")
            cmdSQL.Parameters.AddWithValue("@CheckSum", "CS1")
            cmdSQL.ExecuteNonQuery()
        End Using

        Dim objScreen As New WELNONO.BL_CustInfo.clsBL_CustomerMaster With {
            .ScrXmlCaption = "<CAPTIONS><CUS_tCusMst><BrID>Branch</BrID><CusID>Customer</CusID></CUS_tCusMst></CAPTIONS>"}
        ' C1 was inserted above and C9 was not, so the first pass is the good customer and the
        ' second the bad one.
        For Each strCusID As String In {"C1", "C9"}
            Dim strXML As String = "<SCREEN><EVENT><evMnuId>CUS01</evMnuId><evUsrBrwLang>en-US</evUsrBrwLang><evOprtnTag>M</evOprtnTag></EVENT>" &
                "<TBLCONTROL><OprBrId>001</OprBrId></TBLCONTROL><CUS_tCusMst><BrID>001</BrID><CusID>" & strCusID & "</CusID></CUS_tCusMst></SCREEN>"
            Dim arrResult() As String = objScreen.FnKeyvaldtn("EXAMPLE", strXML)
            ' Element 0 "-1" means the check passed, as in the status arrays; any other value is
            ' printed as failed, followed by the detail in element 1.
            Console.WriteLine("Customer " & strCusID & ": " & If(arrResult(0) = "-1", "passed", "failed") & " " & arrResult(1))
        Next
    End Sub
End Module
