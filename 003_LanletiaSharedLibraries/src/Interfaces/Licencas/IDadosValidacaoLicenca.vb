' Holds licence validation counts: allowed, occupied and reserved space, plus a basic-limit flag.
Namespace Interfaces.Licencas
Public Interface IDadosValidacaoLicenca

    Property TotalLicencasPermitidas As Integer
    Property LicencasOcupadas As Integer
    Property TotalBasicosExcedido As Boolean
    Property EspacoReservado As Integer

End Interface
End Namespace
