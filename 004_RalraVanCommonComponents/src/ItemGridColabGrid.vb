''' <summary>
''' Pairs a header string with an integer, both set by the constructor and publicly writable.
''' </summary>
Public Class ItemGridColabGrid
    Public HeaderColuna As String
    Public Tamanho As Integer

    Public Sub New(HeaderColuna As String, Tamanho As Integer)
        Me.HeaderColuna = HeaderColuna
        Me.Tamanho = Tamanho
    End Sub
End Class
