' Maps each string key to a sequence of notification attributes through one settable property.
Imports Lanletia.GalveTor.[Shared].Libraries.Notifications

Namespace Notificacoes.Interfaces
Public Interface INotificationDetails
    Property Details As Dictionary(Of String, IEnumerable(Of INotificationAttributes))
End Interface
End Namespace
