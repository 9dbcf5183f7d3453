''' <summary>
''' Plain data holder with an integer Id, six string properties and three Date properties, and no
''' methods, defaults or checks.
''' </summary>
Public Class Noticia
    Public Property Id As Integer
    Public Property Lingua As String
    Public Property Titulo As String
    Public Property Resumo As String
    Public Property Foto As String
    Public Property Autor As String
    Public Property Link As String

    Public Property Data As Date
    Public Property DataOnline As Date
    Public Property DataOffline As Date


End Class
