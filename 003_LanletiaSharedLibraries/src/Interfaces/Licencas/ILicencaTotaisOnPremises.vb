' Holds available, total and occupied licence counts.
Namespace Interfaces.Licencas
Public Interface ILicencaTotaisOnPremises

    Property Disponiveis As Integer
    Property Total As Integer
    Property Ocupadas As Integer

End Interface
End Namespace
