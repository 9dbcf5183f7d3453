''' <summary>
''' Implementers receive the connection string and the user's email to open the screen.
''' </summary>
Public Interface IRegistarSituacao

    ''' <summary>
    ''' Exibe o formulario para registar uma situação
    ''' </summary>
    Sub AbreEcraRegistarSituacao(conexao As String, emailUtilizador As String)

End Interface
