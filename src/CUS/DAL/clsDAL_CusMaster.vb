Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

Namespace CUS.DAL
    ''' <summary>
    ''' What the customer reference masters share: one table whose records are known by one code
    ''' or short description (the key). Each master names its table, key and shown columns.
    ''' </summary>
    Public MustInherit Class clsDAL_CusMaster
        Private ReadOnly strTable, strKey, strCols As String

        Protected Sub New(ByVal strTableName As String, ByVal strKeyCol As String, ByVal strSelCols As String)
            strTable = strTableName : strKey = strKeyCol : strCols = strSelCols
        End Sub

        ''' <summary>
        ''' Readies the master: its table must be readable on the configured database (each query
        ''' opens its own connection), so a wrong database fails here and not in a check.
        ''' </summary>
        Public Sub FuncInitComp()
            FnHasRows("SELECT " & strKey & " FROM " & strTable & " LIMIT 0")
        End Sub

        ''' <summary>
        ''' "0" when a record already holds the key value, "-1" when it is free. On modify the
        ''' screen checks the value typed over the record's own, so a holder is another record.
        ''' </summary>
        Protected Function FnChkFree(ByVal strValue As String) As String()
            Return FnStatus(Not FnHasRows("SELECT " & strKey & " FROM " & strTable & " WHERE " & strKey & " = @p0", strValue))
        End Function

        ''' <summary>
        ''' "-1" when a record holds the key value, "0" when none does: on modify the record must exist.
        ''' </summary>
        Protected Function FnChkHeld(ByVal strValue As String) As String()
            Return FnStatus(FnHasRows("SELECT " & strKey & " FROM " & strTable & " WHERE " & strKey & " = @p0", strValue))
        End Function

        ''' <summary>
        ''' The record of the key value as XML, one element named after the table with the shown
        ''' columns; an empty data set when there is none.
        ''' </summary>
        Protected Function FnSelRecord(ByVal strValue As String) As String
            Dim dsRec As DataSet = New DataAccess().FnGetDataSet("SELECT " & strCols & " FROM " & strTable & " WHERE " & strKey & " = @p0", strValue)
            dsRec.Tables(0).TableName = strTable
            Return New StrManip().FnDSToXML(dsRec)
        End Function
    End Class
End Namespace
