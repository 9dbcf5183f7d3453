' Pairs one message argument value with its BError argument kind. GetErrorsAsStructure builds one
' per Args row.
Imports Lanletia.GalveTor.[Shared].Libraries

Namespace Models
Public Class ErrorArgument
    Public Sub New(argument As Object)
        ' A Nothing argument is rejected, so every instance carries a value. The one-argument
        ' constructor leaves the kind at Translatable, the enum's zero value.
        If argument Is Nothing Then Throw New ArgumentNullException("argument")
        Me.Argument = argument
    End Sub
    Public Sub New(argument As Object, argType As BError.enumArgType)
        Me.New(argument)
        Me.ArgumentType = argType
    End Sub

    Private _Argument As Object
    Public Property Argument As Object
        Get
            Return _Argument
        End Get
        Set(ByVal value As Object)
            _Argument = value
        End Set
    End Property

    Private _ArgumentType As BError.enumArgType
    Public Property ArgumentType As BError.enumArgType
        Get
            Return _ArgumentType
        End Get
        Set(ByVal value As BError.enumArgType)
            _ArgumentType = value
        End Set
    End Property
End Class
End Namespace
