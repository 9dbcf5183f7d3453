Namespace Notificacoes.Atributos
''' <summary>
''' One identifier per property, since AllowMultiple is False, and it is fixed when the attribute is
''' built.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public Class ModeloDetalhe
    Inherits System.Attribute

    Private _Identificador As String
    ''' <summary>
    ''' Símbolo que será utilizado nos templates de notificação.
    ''' Ex: #cpf
    ''' </summary>
    Public ReadOnly Property Identificador As String
        Get
            Return _Identificador
        End Get
    End Property

    Public Sub New(identificador As String)
        _Identificador = identificador
    End Sub
End Class
End Namespace
