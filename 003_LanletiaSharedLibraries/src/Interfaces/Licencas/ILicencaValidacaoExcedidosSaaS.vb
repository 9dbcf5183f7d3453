' Flags which SaaS limits are exceeded (administrators, users, basics) and gives the total
' reserved space.
Namespace Interfaces.Licencas
Public Interface ILicencaValidacaoExcedidosSaaS

    Property TotalAdministradoresSaasExcedido As Boolean
    Property TotalUtilizadoresSaasExcedido As Boolean
    Property TotalBasicosSaasExcedido As Boolean
    Property TotalEspacoReservado As Integer

End Interface
End Namespace
