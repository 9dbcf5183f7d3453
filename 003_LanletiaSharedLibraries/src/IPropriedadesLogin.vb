' Exposes what a login step produced: the profile, the chosen language and database, the attempt
' counts and the connection string.
Imports Lanletia.Shared.Libraries.Authentication

Public Interface IPropriedadesLogin

    ReadOnly Property Profile As IProfile
    ReadOnly Property LinguaSelecionada As String
    ReadOnly Property BaseDeDadosSelecionada As IProfileDatabase
    ReadOnly Property TentativasLoginBaseDeDadosSelecionada As Integer
    ReadOnly Property TentativasLogin As Integer
    ReadOnly Property ConexaoBaseDeDados As String

End Interface
