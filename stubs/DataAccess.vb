' Stand-in for the TTDataAccess framework assembly, which this repository lacks. SQL Server can't
' be had here: it opens the SQLite database that the setting WELNONO_DB names.
Imports Microsoft.Data.Sqlite

Namespace TTDataAccess.FRW.TTDataAccess
    Public Class DataAccess

        ''' <summary>
        ''' Runs one query with its values bound in order to @p0, @p1, ... and returns its rows.
        ''' </summary>
        Public Function FnGetDataSet(ByVal strSQL As String, ByVal ParamArray arrValues() As Object) As DataSet
            Dim dsResult As New DataSet
            Using conDB As New SqliteConnection("Data Source=" & WELNONOFRW.FRW.CBS_Config.CBS_Config.DBPath & ";Mode=ReadWrite")
                conDB.Open()
                Using cmdSQL As SqliteCommand = conDB.CreateCommand()
                    cmdSQL.CommandText = strSQL
                    For intValue As Integer = 0 To arrValues.Length - 1
                        cmdSQL.Parameters.AddWithValue("@p" & intValue, If(arrValues(intValue), DBNull.Value))
                    Next
                    Using rdrSQL As SqliteDataReader = cmdSQL.ExecuteReader()
                        dsResult.Tables.Add().Load(rdrSQL)
                    End Using
                End Using
            End Using
            Return dsResult
        End Function
    End Class

    ''' <summary>
    ''' The connection holder that a screen creates; each DataAccess call opens its own.
    ''' </summary>
    Public Class DAComCon
    End Class
End Namespace
