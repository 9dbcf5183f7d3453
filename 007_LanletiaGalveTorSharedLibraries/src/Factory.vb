''' <summary>
''' Builds an object of type T by reflection. It loads the assembly named by Assembly, creates the
''' type named by Class with a case-insensitive lookup, and passes Args to its constructor. It then
''' checks that the result is a T. Callers must set all three properties before calling
''' CreateIntance. A class that cannot be created or a result of the wrong type raises a plain
''' Exception with a Portuguese message.
''' </summary>
Public Class Factory(Of T)

    Public Property Assembly() As String
    Public Property [Class]() As String
    Public Property Args() As Object()

    Public Function CreateIntance() As T

        'Search assembly
        Dim loadedAssembly = System.Reflection.Assembly.Load(Me.Assembly)
        If loadedAssembly Is Nothing Then
            Throw New System.Exception(String.Format("Assembly '{0}' não encontrada.", Me.Assembly))
        End If

        'Load object
        Dim obj = loadedAssembly.CreateInstance(Me.Class, True, System.Reflection.BindingFlags.CreateInstance, _
                                Nothing, Me.Args, Nothing, Nothing)
        If obj Is Nothing Then
            Throw New System.Exception(String.Format("Classe '{1}' não encontrada na assembly '{0}'.", Me.Assembly, Me.Class))
        End If

        'Check if object is type
        Dim obj_type = obj.GetType
        If Not TypeOf obj Is T Then
            Throw New System.Exception(String.Format("A classe '{1}' não é do tipo esperado.", Me.Assembly, Me.Class))
        End If

        'Return the apropriate instance of the factory object/type
        Return CType(obj, T)

    End Function

End Class
