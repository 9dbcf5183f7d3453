Namespace Authentication

    ''' <summary>
    ''' Notificação de logins falhados: quando um utilizador chega ao máximo de tentativas (Auth/MaxFailedLogin), os
    ''' responsáveis (GDPR/DPO) recebem o template ativo do tipo ProfileNotification.
    ''' </summary>
    <ComponentModel.Composition.Export(GetType(Global.Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes))>
    <ComponentModel.Composition.PartCreationPolicy(ComponentModel.Composition.CreationPolicy.NonShared)>
    Public Class ProfileNotification
        Implements Global.Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes

        ''' <summary>
        ''' NameOf gives "ProfileNotification". The class uses it as Identifier, as Name and as the
        ''' template type it looks up, so a template must be stored under that type to be found.
        ''' </summary>
        Private Const Type As String = NameOf(ProfileNotification)

        Public Property Identifier As String = Type Implements Global.Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes.Identifier
        Public Property Name As String = Type Implements Global.Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes.Name
        Public Property AditionalFields As Dictionary(Of String, Object) Implements Global.Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes.AditionalFields
        Public Property PropertyDescriptions As Dictionary(Of String, String) Implements Global.Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes.PropertyDescriptions

        Public Property Username As String = String.Empty
        Public Property DestinatariesEmail As New List(Of String)

        Public Shared Sub NotifyMaxFailedLogin(transaction As Microsoft.Data.SqlClient.SqlTransaction, profileNotification As ProfileNotification)
            ' Configuration is initialized from the transaction's own connection string only when
            ' it hasn't been initialized yet.
            If ConfigurationController.Configuration Is Nothing Then ConfigurationController.Initialize(transaction.Connection.ConnectionString)
            ' Takes the first active template of this type. Any other match is ignored.
            Dim template = Global.Lanletia.GalveTor.Shared.Libraries.Notifications.GetTemplates(transaction, New Global.Lanletia.GalveTor.Shared.Libraries.Notifications.Template.Filter With {.Activo = True, .Type = Type}).FirstOrDefault
            ' A missing template is logged rather than thrown, and the caller's transaction is
            ' left untouched.
            If template Is Nothing Then
                BError.LogSystemError("Não estão configurados os templates para as notificações NOTIF-->WNOTIF.")
                Return
            End If
            ' With no recipients nothing is sent, and unlike a missing template nothing is logged
            ' either.
            If Not profileNotification.DestinatariesEmail.Any Then Return
            ' Each address becomes one e-mail recipient of one HTML message. The notification
            ' object itself is passed as ReplacementObject.
            Dim notificacao As New Global.Lanletia.GalveTor.Shared.Libraries.Notifications.Notification With {.Message = template.Template, .IsHtmlMessage = True,
                .Subject = template.Subject, .ReplacementObject = profileNotification,
                .Destinataries = profileNotification.DestinatariesEmail.Select(Function(e) New Global.Lanletia.GalveTor.Shared.Libraries.Notifications.Notification.Destinatary With {
                    .Type = Global.Lanletia.GalveTor.Shared.Libraries.Notifications.Notification.Destinatary.enumType.Email, .Email = e}).ToList}
            ' ParseNotification runs before SetNotification writes the message through the
            ' caller's transaction. This method neither commits nor rolls that transaction back.
            Global.Lanletia.GalveTor.Shared.Libraries.Notifications.ParseNotification(notificacao)
            Global.Lanletia.GalveTor.Shared.Libraries.Notifications.SetNotification(transaction, notificacao)
        End Sub

    End Class

End Namespace
