' Gives callers an IProfile by building the GalveTor Profile over the profile database they pass
' in.
Imports Lanletia.Shared.Libraries.Authentication.GalveTor
Imports Lanletia.Shared.Libraries.Authentication

Namespace Authentication
    Public Class ProfilerLogin


        Public Shared Function GetProfile(ByVal database As IProfileDatabase) As IProfile
            ' Each call returns a new Profile; nothing is cached.
            Return New lanletia.Shared.Libraries.Authentication.GalveTor.Profile(database)
        End Function
    End Class
End Namespace
