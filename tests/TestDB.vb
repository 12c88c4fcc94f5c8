Imports Microsoft.Data.Sqlite

' One database setting serves the whole process, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh SQLite database from the shipped schema for each test, with rows of its own.
''' </summary>
Friend Module TestDB
    Friend Sub FnNewDB()
        Dim strPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Environment.SetEnvironmentVariable("WELNONO_DB", strPath)
        FnExec(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "WELNONO.sql")))
    End Sub

    ''' <summary>
    ''' Adds one row: the table, then column and value in turn.
    ''' </summary>
    Friend Sub FnAddRow(ByVal strTable As String, ByVal ParamArray arrColValue() As String)
        Dim arrCols As New List(Of String)
        Dim arrValues As New List(Of String)
        For intCol As Integer = 0 To arrColValue.Length - 1 Step 2
            arrCols.Add(arrColValue(intCol))
            arrValues.Add(arrColValue(intCol + 1))
        Next
        FnExec("INSERT INTO " & strTable & " (" & String.Join(", ", arrCols) & ") VALUES (" &
               String.Join(", ", arrCols.Select(Function(c, i) "@p" & i)) & ")", arrValues.ToArray())
    End Sub

    Private Sub FnExec(ByVal strSQL As String, ByVal ParamArray arrValues() As String)
        Using conDB As New SqliteConnection("Data Source=" & Environment.GetEnvironmentVariable("WELNONO_DB"))
            conDB.Open()
            Using cmdSQL As SqliteCommand = conDB.CreateCommand()
                cmdSQL.CommandText = strSQL
                For intValue As Integer = 0 To arrValues.Length - 1
                    cmdSQL.Parameters.AddWithValue("@p" & intValue, arrValues(intValue))
                Next
                cmdSQL.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The message numbers in a screen XML's ERRMSG.
    ''' </summary>
    Friend Function FnMsgNos(ByVal strXML As String) As String()
        Return XElement.Parse(strXML).Descendants("ERRORNO").Select(Function(x) x.Value).ToArray()
    End Function
End Module
