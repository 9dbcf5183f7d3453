''' <summary>
''' Extends BError with a typed result, so one object can carry an operation's errors, its success
''' messages and the value it produced. The constructors that take an existing BError copy its
''' tables and exceptions in through Merge and can also store a result. The message and exception
''' constructors defer to the base class. Each Sucesso overload that takes IDs first records success
''' entries through SetSuccess and then stores the data; the data-only overload leaves the message
''' tables untouched. GetErrorMessage builds the same message as the base class and adds Resultado
''' as Data.
''' </summary>
Public Class BError(Of T)
    Inherits BError

#Region " Construtores "

    Public Sub New()

    End Sub

    Public Sub New(err As String)
        MyBase.new(err)

    End Sub

    Public Sub New(ex As Exception)
        MyBase.new(ex)

    End Sub

    Public Sub New(erro As BError, data As T)
        Me.Merge(erro)
        Me.Resultado = data
    End Sub

    Public Sub New(erro As BError)
        Me.Merge(erro)
    End Sub

#End Region

#Region " Métodos "

    Private _Resultado As T
    ''' <summary>
    ''' Resultado da operação
    ''' </summary>
    ''' <remarks>Se vazio, foi gerado erro ou não foram feitas alterações</remarks>
    Public Property Resultado As T
        Get
            Return _Resultado
        End Get
        Set(value As T)
            _Resultado = value
        End Set
    End Property

    Public Overrides Function GetErrorMessage() As BError.ErrorMessage
        Return New ErrorMessage() With {
            .HasErrors = Me.HasErrors(),
            .Successes = GetErrorsAsString(enumErrorType.Success),
            .Warnings = GetErrorsAsString(enumErrorType.Warning),
            .Errors = GetErrorsAsString(enumErrorType.Validate),
            .Id = String.Join(",", Me.GetIDs()),
            .Data = Me.Resultado
        }
    End Function
    Public Overloads Sub Sucesso(operacao As enumOperSuccess,
                                 idsCriados As List(Of String),
                                 idsEditados As List(Of String),
                                 data As T)
        Me.SetSuccess(operacao, idsCriados, idsEditados)
        Me.Resultado = data
    End Sub

    Public Overloads Sub Sucesso(operacao As enumOperSuccess, id As Object, data As T)
        Me.SetSuccess(operacao, id)
        Me.Resultado = data
    End Sub

    Public Overloads Sub Sucesso(data As T)
        Me.Resultado = data
    End Sub

#End Region

End Class
