' Stand-in for the WELNONOFRW framework assembly's configuration class, which this repository
' lacks. The setting WELNONO_DB (an environment variable) names the SQLite database file.
Namespace WELNONOFRW.FRW.CBS_Config
    Public Class CBS_Config
        Public Shared ReadOnly Property DBPath As String
            Get
                Return If(Environment.GetEnvironmentVariable("WELNONO_DB"), "WELNONO.db")
            End Get
        End Property
    End Class
End Namespace
