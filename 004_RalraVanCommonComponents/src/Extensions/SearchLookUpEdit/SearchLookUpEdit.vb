Imports DevExpress.XtraEditors.SearchLookUpEdit
Imports System.Runtime.CompilerServices
Imports Lanletia.GalveTor.Shared.Libraries

Namespace Extensions.SearchLookUpEdit
Public Module SearchLookUpEdit

    ''' <summary>
    ''' The Extension attribute lets callers write edit.CarregarDataSource(linhas) on any
    ''' SearchLookUpEdit.
    ''' </summary>
    <Extension()>
    Public Sub CarregarDataSource(edit As DevExpress.XtraEditors.SearchLookUpEdit, linhas As IEnumerable(Of Object))
        ' Replaces the editor's previous data source with the given sequence.
        edit.Properties.DataSource = linhas
    End Sub

End Module
End Namespace
