Imports System.Reflection

''' <summary>Reaches the designer-made (Friend) controls of part 004's forms, as their own code does.</summary>
Module Ui16

    Public Function Membro(dono As Object, nome As String) As Object
        Dim tipo = dono.GetType()
        Do While tipo IsNot Nothing
            Dim p = tipo.GetProperty(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(dono)
            Dim f = tipo.GetField(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(dono)
            tipo = tipo.BaseType
        Loop
        Throw New MissingMemberException(dono.GetType().Name, nome)
    End Function

    ''' <summary>Runs a Private/Friend method (a button's Click handler) of the form.</summary>
    Public Function Chama(dono As Object, nome As String, ParamArray args() As Object) As Object
        Return dono.GetType().GetMethod(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(dono, args)
    End Function

End Module
