' Describes the two-factor code notification and queues it as an email. Instances are exported for
' composition as notification attributes, with Identifier and Name both set to the class name.
' Their string properties copy a two-factor model so they can serve as a template's replacement
' object. NotifyTwoFactorAuthentication first makes sure configuration is initialized and picks
' the first active template of this type. It then builds a single-recipient HTML notification,
' parses it and passes it to SetNotification on the caller's transaction. Failures are logged
' rather than thrown.
Imports System.ComponentModel.Composition

Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.Notifications

Imports Lanletia.Shared.Libraries.TwoFactorAuthentication.Models

Imports Microsoft.Data.SqlClient

Namespace TwoFactorAuthentication.Notifications
''' <summary>
''' NonShared makes the container create a new instance for each import instead of sharing one.
''' </summary>
<Export(GetType(INotificationAttributes))>
<PartCreationPolicy(CreationPolicy.NonShared)>
Public Class TwoFactorAuthentication
    Implements INotificationAttributes

    ''' <summary>
    ''' NameOf yields the bare class name, which serves both as the exported identifier and as the
    ''' template type looked up when sending.
    ''' </summary>
    Private Const Type As String = NameOf(Notifications.TwoFactorAuthentication)

    Public Property Identifier As String Implements INotificationAttributes.Identifier
    Public Property Name As String Implements INotificationAttributes.Name

    Public Property AditionalFields As Dictionary(Of String, Object) Implements INotificationAttributes.AditionalFields
    Public Property PropertyDescriptions As Dictionary(Of String, String) Implements INotificationAttributes.PropertyDescriptions

    Public Property ID As String
    Public Property UserID As String
    Public Property Codigo As String
    Public Property DataLimite As String
    Public Property Email As String
    Public Property Nome As String

    Sub New()
        Identifier = Type
        Name = Type
        ID = String.Empty
        UserID = String.Empty
        Codigo = String.Empty
        DataLimite = String.Empty
        Email = String.Empty
        Nome = String.Empty
    End Sub

    ''' <summary>
    ''' The fields are cleared as in the default constructor. Each model value, the numbers and date
    ''' included, is then converted to text through ACStr.
    ''' </summary>
    Sub New(twoFactorAuthentication As Models.TwoFactorAuthentication)
        Identifier = Type
        Name = Type
        ID = String.Empty
        UserID = String.Empty
        Codigo = String.Empty
        DataLimite = String.Empty
        Email = String.Empty
        Nome = String.Empty

        ID = BUtils.ACStr(twoFactorAuthentication.ID)
        UserID = BUtils.ACStr(twoFactorAuthentication.UserID)
        Codigo = BUtils.ACStr(twoFactorAuthentication.Codigo)
        DataLimite = BUtils.ACStr(twoFactorAuthentication.DataLimite)
        Email = BUtils.ACStr(twoFactorAuthentication.Email)
        Nome = BUtils.ACStr(twoFactorAuthentication.Nome)
    End Sub

    Public Shared Sub NotifyTwoFactorAuthentication(transaction As SqlTransaction, twoFactorAuthentication As TwoFactorAuthentication)
        Try
            ' Configuration is initialized once, from the transaction's connection string, if
            ' nothing has done so yet. This needs a transaction that is still attached to a
            ' connection.
            If ConfigurationController.Configuration Is Nothing Then ConfigurationController.Initialize(transaction.Connection.ConnectionString)
            ' When several active templates share this type, only the first one returned is used;
            ' if there are none, the result is Nothing.
            Dim _template As Template = GetTemplates(transaction, New Template.Filter With {
                                                                                                    .Activo = True,
                                                                                                    .Type = Type
                                                                                                }).FirstOrDefault
            If _template IsNot Nothing Then
                ' With a debugger attached, the mail goes to a fixed test address instead of the
                ' user's own.
                Dim sendToDestinatary As New Notification.Destinatary() With {.Type = Notification.Destinatary.enumType.Email,
                                                                                            .Email = If(System.Diagnostics.Debugger.IsAttached, "tester@mailhost.example", twoFactorAuthentication.Email)}

                Dim notificationInstance As New Notification With {.Message = _template.Template,
                                                                                 .IsHtmlMessage = True,
                                                                                 .Subject = _template.Subject,
                                                                                 .ReplacementObject = twoFactorAuthentication,
                                                                                 .Destinataries = {sendToDestinatary}.ToList}
                ' Parsing happens before the same instance is handed to SetNotification inside the
                ' caller's transaction.
                ParseNotification(notificationInstance)
                SetNotification(transaction, notificationInstance)
            Else
                BError.LogSystemError("Não estão configurados os templates para as notificações NOTIF-->WNOTIF.")
            End If
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try
    End Sub

End Class
End Namespace
