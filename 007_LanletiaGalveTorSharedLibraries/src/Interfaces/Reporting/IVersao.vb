' Holds one version record, linked to a listing through ListagemId, with a Decimal version number.
Namespace Interfaces.Reporting
Public Interface IVersao
    Property ListagemId As Integer
    Property Versao As Decimal
    Property UtilizadorID As Integer
    Property Data As Date
    Property Motivo As String
    Property Codigo As String
End Interface
End Namespace
