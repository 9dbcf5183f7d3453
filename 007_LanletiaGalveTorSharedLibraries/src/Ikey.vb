''' <summary>
''' Contract returning registry keys as one flat list or as nested lists.
''' </summary>
Public Interface IKey
    Function GetRegistryKeys() As List(Of Key)
    Function GetRegistryListOfKeys() As List(Of List(Of Key))
End Interface
