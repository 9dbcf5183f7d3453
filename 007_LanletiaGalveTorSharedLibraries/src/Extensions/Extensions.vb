Imports System.Data
Imports System.Runtime.CompilerServices

Namespace Extensions
Public Module Extensions

    ''' <summary>
    ''' Marks as Deleted every live row whose key column is not in keysToKeep. For example, with
    ''' keys 1, 2 and 3 and keysToKeep {2}, rows 1 and 3 are deleted. Duplicate keys make
    ''' ToDictionary throw before any row is deleted.
    ''' </summary>
    <Extension()>
    Sub DeleteRows(dataTable As DataTable, keysToKeep As List(Of Integer), key As String)
        Dim rowsToDelete = dataTable.AsEnumerable().
                Where(Function(row) row.RowState <> DataRowState.Deleted).
                ToDictionary(Function(row) row.Field(Of Integer)(key), Function(row) row)
        Dim keysToDelete = rowsToDelete.Keys.Except(keysToKeep)
        keysToDelete.ToList().ForEach(Sub(id) rowsToDelete(id).Delete())
    End Sub

    ''' <summary>
    ''' Same as the Integer overload, using default string equality. A DBNull key yields Nothing,
    ''' which ToDictionary rejects.
    ''' </summary>
    <Extension()>
    Sub DeleteRows(dataTable As DataTable, keysToKeep As List(Of String), key As String)
        Dim rowsToDelete = dataTable.AsEnumerable().
                Where(Function(row) row.RowState <> DataRowState.Deleted).
                ToDictionary(Function(row) row.Field(Of String)(key), Function(row) row)
        Dim keysToDelete = rowsToDelete.Keys.Except(keysToKeep)
        keysToDelete.ToList().ForEach(Sub(id) rowsToDelete(id).Delete())
    End Sub
End Module
End Namespace
