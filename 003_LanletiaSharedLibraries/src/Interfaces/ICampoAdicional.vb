' Holds an attribute code with its default value in plain and RTF form.
Namespace Interfaces

    Public Interface ICampoAdicional

        Property CodAtributo As Integer
        Property ValorDefault As String
        Property ValorDefaultRtf As String

    End Interface
End Namespace
