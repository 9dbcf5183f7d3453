Imports System

''' <summary>
''' A plain data holder with no logic: every property can be read and written, nothing is validated,
''' and the properties after the optional marker may simply stay unset.
''' </summary>
Public Class NovidadeApreciacao

    Public Property Versao As String
    Public Property ModuloId As Integer
    Public Property UtilizadorId As Integer
    Public Property ColaboradorId As Integer
    Public Property IPUser As String
    Public Property BaseDeDados As String
    Public Property CodClienteLanletia As String
    Public Property Apreciacao As Boolean
    Public Property ApreciacaoTexto As String
    Public Property DataApreciacao As Date
    ''[OPCIONAL]
    Public Property NomeUtilizador As String
    Public Property LoginUtilizador As String
    Public Property EmailUtilizador As String
    Public Property EmailColaborador As String

End Class
