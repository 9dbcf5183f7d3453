' Renders template-driven notifications, queues them through BNotif, and manages the SQL Server
' tables for templates, their per-language texts, their detail links and the sending accounts.
' SetNotification resolves the account and, when the ReplacementObject carries a template id,
' groups recipients by language and inserts one message per language after ParseNotification has
' filled §tag§ placeholders. The placeholders are filled from scalar properties, dictionary
' properties, detail sub-templates, a report body and the template's extra query. Database
' operations come in pairs: a connection-string overload opens a connection and transaction, calls
' the SqlTransaction overload and then commits or rolls back. A MEF catalog built from assemblies
' in the application folder supplies the INotificationAttributes types whose properties become the
' tags offered for each notification type.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Lanletia.GalveTor.Shared.Libraries.Exceptions
Imports Microsoft.Data.SqlClient
Imports System.Net.Mail
Imports Lanletia.GalveTor.Shared.Libraries.Notificacoes.Interfaces
Imports Lanletia.GalveTor.Shared.Libraries.Notificacoes.Atributos
Imports System.Reflection
Imports Lanletia.GalveTor.Shared.Libraries.Interfaces.Reporting
Imports System.ComponentModel.Composition
Imports System.ComponentModel.Composition.Hosting
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Public Class Notifications
    ''' <summary>
    ''' Table names are used both in SQL text and as DataSet table names, so the same constant later
    ''' indexes localDs.Tables and picks the data adapter for that table.
    ''' </summary>
    Private Const TableName_Account As String = "WNotifAccount"
    Private Const TableName_Template As String = "WNotifTemplates"
    Private Const TableName_Language As String = "WNotifTemplateLanguages"
    Private Const TableName_Detail As String = "WNotifTemplateDetails"

#Region " Aux Methods "

    ''' <summary>
    ''' Reads the property that has the same name as [property] from replacementObject's own runtime
    ''' type. The PropertyInfo may therefore come from another type as long as the name matches.
    ''' </summary>
    Private Shared Sub ReplaceTag(ByVal replacementObject As Object, ByVal [property] As System.Reflection.PropertyInfo,
                                  ByRef notification As Notification)
        ' Matching ignores case, so §total§ and §Total§ are both replaced. The property name goes
        ' into the pattern as it stands.
        Dim regex As New Regex(String.Format("§{0}§", [property].Name), RegexOptions.IgnoreCase)
        Dim valor = replacementObject.GetType().GetProperty([property].Name).GetValue(replacementObject)
        ' A null value fills the tag with an empty string instead of leaving it for
        ' ClearEmptyTags.
        Dim textValue As String = If(IsNothing(valor), String.Empty, valor.ToString())

        notification.Subject = regex.Replace(notification.Subject, textValue)
        ' A second pattern catches the same tag after an HTML editor has turned each § into the
        ' &sect; entity.
        Dim regex2 As New Regex(String.Format("&sect;{0}&sect;", [property].Name), RegexOptions.IgnoreCase)
        notification.Subject = regex2.Replace(notification.Subject, textValue)

        ' For messages not flagged as HTML, line breaks in the value become HTML breaks via
        ' BUtils.GetCRLFtoBR, but only in the body; the subject above already received the raw
        ' value.
        If Not notification.IsHtmlMessage Then
            textValue = BUtils.GetCRLFtoBR(textValue)
        End If


        notification.Message = regex.Replace(notification.Message, textValue)
        notification.Message = regex2.Replace(notification.Message, textValue)
    End Sub

    ''' <summary>
    ''' Tag-name overload used by ParseNotification. The tag is escaped, so dictionary keys
    ''' containing characters such as '.' or '(' match literally. Unlike the PropertyInfo overload,
    ''' it does no line-break conversion.
    ''' </summary>
    Private Shared Sub ReplaceTag(ByVal value As Object, ByVal tag As String,
                                  ByRef notification As Notification)
        Dim regex As New Regex(String.Format("§{0}§", Regex.Escape(tag)), RegexOptions.IgnoreCase)
        Dim textValue As String = If(IsNothing(value), String.Empty, value.ToString())

        ' Both spellings of the tag are replaced in both the subject and the body; for example,
        ' tag Total with value 12 turns 'Order §total§' into 'Order 12'.
        notification.Subject = regex.Replace(notification.Subject, textValue)
        Dim regex2 As New Regex(String.Format("&sect;{0}&sect;", Regex.Escape(tag)), RegexOptions.IgnoreCase)
        notification.Subject = regex2.Replace(notification.Subject, textValue)

        notification.Message = regex.Replace(notification.Message, textValue)
        notification.Message = regex2.Replace(notification.Message, textValue)
    End Sub

    ''' <summary>
    ''' Removes every leftover §...§ or &amp;sect;...&amp;sect; span from the body only; the subject
    ''' keeps unfilled tags. The lazy .*? pairs each opening marker with the nearest closing one and
    ''' does not cross line breaks, so 'A §X§ B §Y§' becomes 'A  B ', while a marker pair split over
    ''' two lines stays. The object is changed in place and also returned.
    ''' </summary>
    Public Shared Function ClearEmptyTags(ByVal notification As Notification) As Notification
        Dim emptyTagRegex As String = "§.*?§"
        notification.Message = Regex.Replace(notification.Message, emptyTagRegex, String.Empty)

        Dim emptyTagRegex2 As String = "&sect;.*?&sect;"
        notification.Message = Regex.Replace(notification.Message, emptyTagRegex2, String.Empty)

        Return notification
    End Function

    ''' <summary>
    ''' With no language, template or connection, only property and dictionary tags are filled; no
    ''' report body, detail expansion or extra query runs.
    ''' </summary>
    Public Shared Function ParseNotification(ByVal notification As Notification) As Notification
        Return ParseNotification(notification, String.Empty, Nothing, String.Empty)
    End Function

    ''' <summary>
    ''' Fills the notification in place and returns it, in a fixed order. The TemplateID property is
    ''' set first. Then either a report replaces the whole body or detail lists are expanded into
    ''' their tags. Scalar, dictionary and extra-query tags follow, so tags inside report or detail
    ''' text are filled by the same passes. Leftover tags are cleared last. Without a
    ''' ReplacementObject nothing changes, not even tag clearing.
    ''' </summary>
    Public Shared Function ParseNotification(ByVal notification As Notification, ByVal languageCode As String,
                                             ByVal template As Template, ByVal connstring As String) As Notification
        If notification.ReplacementObject IsNot Nothing Then
            Dim keys As New List(Of Key)
            Dim replasementText As String
            ' ACInt turns a missing template into 0, which skips the TemplateID write below.
            Dim templateId As Integer = BUtils.ACInt(template?.Id)

            'Altera campo no ReplacementObject: "TemplateID"
            If templateId <> 0 Then
                Try
                    ' Each ?. stops quietly when the object has no TemplateID property. A property
                    ' whose type cannot take the Integer throws in SetValue; that error is logged,
                    ' not rethrown.
                    notification?.ReplacementObject?.GetType()?.GetProperty("TemplateID")?.SetValue(notification.ReplacementObject, templateId)
                Catch ex As Exception
                    BError.LogSystemError(ex)
                End Try
            End If

            'Acrescenta tratamento para tipo recorrendo a listagem
            If template IsNot Nothing AndAlso template.Tipo = BNotif.enumTipoMensagem.Listagem AndAlso template.ListagemId IsNot Nothing Then

                ' Report path for templates of Tipo Listagem with a ListagemId. User id 0 is
                ' passed to the controller. If no controller can be created, or it has no
                ' listings, the body stays the template text.
                Dim reportController = ControladorListagens(connstring, 0)

                If reportController IsNot Nothing AndAlso reportController.Listagens IsNot Nothing AndAlso reportController.Listagens.Any() Then
                    Dim reportKeys As New List(Of Key)
                    ' Culture carries the language code and is the first key, so an extra-query
                    ' column named Culture cannot displace it.
                    reportKeys.Add(New Key With {.Type = GetType(String), .Value = languageCode, .Name = "Culture", .KeyType = Key.EnumType.String})

                    For Each p As PropertyInfo In notification.ReplacementObject.GetType().GetProperties
                        Try
                            ' Uses the same filter as the main tag pass: only the nine scalar
                            ' types accepted by IsValidPropertyType, and never Identifier or Name.
                            ' Each value becomes a string key named after the property.
                            If p.PropertyType <> GetType(Dictionary(Of String, Object)) AndAlso IsValidPropertyType(p) AndAlso Not {"Identifier", "Name"}.Contains(p.Name) Then
                                replasementText = BUtils.ACStr(notification.ReplacementObject.GetType().GetProperty(p.Name).GetValue(notification.ReplacementObject))
                                reportKeys.Add(New Key With {.Type = GetType(String), .Value = replasementText, .Name = p.Name, .KeyType = Key.EnumType.String})
                            End If
                        Catch ex As Exception
                            BError.LogSystemError(ex)
                        End Try
                    Next

                    ' Extra-query columns are added only when no key of that name exists yet, so
                    ' property values win over query columns with the same name. For report
                    ' templates the query runs a second time further down for tag replacement.
                    If Not String.IsNullOrEmpty(template?.QueryVariaveis) Then
                        Dim extraKeys = GetVariaveisExtra(connstring, template.QueryVariaveis, reportKeys)
                        extraKeys.ForEach(Sub(x)
                                              If Not reportKeys.Any(Function(k) k.Name = x.Name) Then
                                                  reportKeys.Add(x)
                                              End If
                                          End Sub)
                    End If

                    ' The rendered report replaces the whole message and the template text is
                    ' discarded. Tags present in the report output are still filled by the passes
                    ' below.
                    Dim tabela As Interfaces.Reporting.IFile = reportController.Html(template.ListagemId.Value, reportKeys, Nothing, Nothing, Nothing)
                    ' The report file bytes are decoded as UTF-8.
                    notification.Message = System.Text.Encoding.UTF8.GetString(tabela.File)
                End If
            Else

                ' Detail expansion runs only for objects implementing INotificationDetails and,
                ' per the checks below, only when a template was passed.
                If TypeOf notification.ReplacementObject Is INotificationDetails Then
                    Dim propertyInfos = notification.ReplacementObject.GetType().GetProperties()
                    ' Properties marked ModeloDetalhe are placeholders for repeated blocks. Their
                    ' Identificador is both the key into Details and the Type of the detail
                    ' template.
                    Dim propertyInfosDetalhe = propertyInfos.Where(Function(prop) System.Attribute.IsDefined(prop, GetType(ModeloDetalhe)))
                    propertyInfosDetalhe.ToList.
                        ForEach(Sub(p)
                                    Dim ModeloAtributo As ModeloDetalhe = DirectCast(System.Attribute.GetCustomAttribute(p, GetType(ModeloDetalhe)), ModeloDetalhe)
                                    If ModeloAtributo IsNot Nothing AndAlso template IsNot Nothing AndAlso notification.ReplacementObject IsNot Nothing AndAlso CType(notification.ReplacementObject, INotificationDetails).Details IsNot Nothing AndAlso CType(notification.ReplacementObject, INotificationDetails).Details.ContainsKey(ModeloAtributo.Identificador) Then
                                        ' Each item in the list becomes one rendered block. Blocks
                                        ' are appended in list order with no separator, so three
                                        ' order lines give three copies of the detail text one
                                        ' after another.
                                        Dim listaModelos = CType(notification.ReplacementObject, INotificationDetails).Details(ModeloAtributo.Identificador).ToList
                                        Dim mensagemTexto As String = String.Empty
                                        listaModelos.ForEach(Sub(modelo)

                                                                 ' The parent template's detail link is chosen by
                                                                 ' Type. Its Template object supplies the language
                                                                 ' text, while a fresh copy loaded by id supplies
                                                                 ' nested details and the extra query for the
                                                                 ' recursive parse.
                                                                 Dim templateDetalhe As Template.Detail = template.Details.FirstOrDefault(Function(i) i.Type = ModeloAtributo.Identificador)
                                                                 If templateDetalhe IsNot Nothing Then

                                                                     ' The block text is in the requested language,
                                                                     ' falling back to the detail template's default body
                                                                     ' when that language is missing.
                                                                     Dim notificationDetalhe As New Notification With {.Message = templateDetalhe.Template.GetTemplate(languageCode)}
                                                                     notificationDetalhe.ReplacementObject = modelo
                                                                     ' Recursive call: the item becomes the
                                                                     ' ReplacementObject of a sub-notification, so its
                                                                     ' own ModeloDetalhe properties are expanded the same
                                                                     ' way. The sub-notification's leftover tags are
                                                                     ' cleared before its text is appended.
                                                                     ParseNotification(notificationDetalhe, languageCode, GetTemplate(connstring, templateDetalhe.Template.Id), connstring)
                                                                     mensagemTexto += notificationDetalhe.Message

                                                                 Else

                                                                     ' When the parent template has no link for this
                                                                     ' Type, the first database template with that Type
                                                                     ' is used instead. It is parsed without a template,
                                                                     ' so only property and dictionary tags apply. If no
                                                                     ' template matches, this item adds nothing.
                                                                     Dim tmp As Template = Notifications.GetTemplates(connstring, New Template.Filter() With {.Type = ModeloAtributo.Identificador}).FirstOrDefault
                                                                     If tmp IsNot Nothing Then
                                                                         Dim notificationDetalhe As New Notification With {.Message = tmp.GetTemplate(languageCode)}
                                                                         notificationDetalhe.ReplacementObject = modelo
                                                                         ParseNotification(notificationDetalhe)

                                                                         mensagemTexto += notificationDetalhe.Message
                                                                     End If
                                                                 End If
                                                             End Sub)

                                        ' The joined blocks replace the tag named after the
                                        ' property itself, not its DisplayName; for example, a
                                        ' property Lines fills §Lines§.
                                        ReplaceTag(mensagemTexto, p.Name, notification)

                                    End If
                                End Sub)

                End If


            End If

            ' Main scalar pass: each valid property fills its tag and is also added to keys, which
            ' become SQL parameters of the extra query. A property that fails to read is logged
            ' and skipped, and the other properties still run.
            For Each p As PropertyInfo In notification.ReplacementObject.GetType().GetProperties
                Try
                    If p.PropertyType <> GetType(Dictionary(Of String, Object)) AndAlso IsValidPropertyType(p) AndAlso Not {"Identifier", "Name"}.Contains(p.Name) Then
                        replasementText = BUtils.ACStr(notification.ReplacementObject.GetType().GetProperty(p.Name).GetValue(notification.ReplacementObject))
                        keys.Add(New Key With {.Type = GetType(String), .Value = replasementText, .Name = p.Name, .KeyType = Key.EnumType.String})
                        ReplaceTag(replasementText, p.Name, notification)
                    End If
                Catch ex As Exception
                    BError.LogSystemError(ex)
                End Try
            Next

            ' Dictionary(Of String, Object) properties supply free-form tags. Each entry fills
            ' both §Prop_Key§ and the bare §Key§; for example, property Extra with entry Code=7
            ' fills §Extra_Code§ and §Code§ with 7. A null dictionary is skipped.
            For Each p As PropertyInfo In notification.ReplacementObject.GetType().GetProperties
                Try
                    If p.PropertyType = GetType(Dictionary(Of String, Object)) Then
                        Dim dic As Object = notification.ReplacementObject.GetType().GetProperty(p.Name).GetValue(notification.ReplacementObject)
                        If Not IsNothing(dic) Then
                            For Each item As KeyValuePair(Of String, Object) In CType(dic, Dictionary(Of String, Object))
                                replasementText = BUtils.ACStr(item.Value)

                                ' The prefixed form is replaced first. A bare §Key§ gets the value
                                ' from the first dictionary that holds that key, because once
                                ' replaced the tag is gone.
                                ReplaceTag(replasementText, $"{p.Name}_{item.Key}", notification)
                                ReplaceTag(replasementText, $"{item.Key}", notification)

                                ' Both names become keys, so the extra query can use either one as
                                ' a parameter name.
                                keys.Add(New Key With {.Type = GetType(String), .Value = replasementText, .Name = $"{p.Name}_{item.Key}", .KeyType = Key.EnumType.String})
                                keys.Add(New Key With {.Type = GetType(String), .Value = replasementText, .Name = $"{item.Key}", .KeyType = Key.EnumType.String})
                            Next
                        End If
                    End If
                Catch ex As Exception
                    BError.LogSystemError(ex)
                End Try
            Next

            ' The template's extra query runs with every collected key as a parameter. The columns
            ' of its first row fill tags of the same name, but only tags that property and
            ' dictionary values left unfilled.
            If Not String.IsNullOrEmpty(template?.QueryVariaveis) Then
                Dim extraKeys = GetVariaveisExtra(connstring, template.QueryVariaveis, keys)
                extraKeys.ForEach(Sub(x) ReplaceTag(x.Value, x.Name, notification))
            End If

            ' Any tag still unfilled is removed from the body here.
            notification = ClearEmptyTags(notification)
        End If

        Return notification
    End Function

    ''' <summary>
    ''' Runs queryVariaveis with the keys as NVarChar parameters and turns the first row of the
    ''' first result table into keys named after its columns, with ACStr text as the values. No
    ''' table or no row gives an empty list, and rows after the first are ignored.
    ''' </summary>
    Private Shared Function GetVariaveisExtra(ByVal conexao As String, ByVal queryVariaveis As String,
                                              ByVal keys As List(Of Key)) As List(Of Key)
        Dim newKeys As New List(Of Key)

        Dim result As New DataSet
        Dim parameters As Object() = Nothing

        ' Starts from an empty parameter array; keys whose names contain ':' or '.' are not
        ' passed.
        DBHelper.LimpaParametros(parameters)

        keys.ForEach(Sub(x)
                         If Not x.Name.Contains(":") AndAlso Not x.Name.Contains(".") Then
                             DBHelper.AdicionaParametros(parameters, x.Name, SqlDbType.NVarChar, x.Value)
                         End If
                     End Sub)

        ' The query text comes from the template and runs as written; it can refer to a key as
        ' @Name, for example @Total for a property Total.
        DBHelper.FillDataSet(conexao, queryVariaveis, parameters, result, "Table")
        If result.Tables.Count > 0 AndAlso result.Tables(0).Rows.Count > 0 Then
            ' Only row 0 is read; a query returning columns Client and DueDate yields two keys
            ' with those names.
            Dim row As System.Data.DataRow = result.Tables(0).Rows(0)

            For Each column As DataColumn In result.Tables(0).Columns
                Dim columnName As String = column.ColumnName
                newKeys.Add(New Key With {.Name = columnName, .KeyType = Key.EnumType.String, .Type = GetType(String), .Value = BUtils.ACStr(row(columnName))})
            Next
        End If

        Return newKeys
    End Function

    ''' <summary>
    ''' Queues the notification inside the caller's transaction and returns the value from
    ''' BNotif.InserirNotificacao. On any exception it logs and returns 0, because False converts to
    ''' 0 for an Integer.
    ''' </summary>
    Public Shared Function SetNotification(Transaction As SqlTransaction, Notification As Notification) As Integer
        Dim retorno As Integer

        Try
            Dim notif As BNotif

            ' Account -1, the Notification default, selects the account flagged IsDefault in
            ' WNotifAccount.
            If Notification.Account.Equals(-1) Then
                notif = New BNotif(BUtils.ACInt(DBHelper.ExecuteScalar(Transaction, "select top 1 ID from WNotifAccount where IsDefault = 1")))
            Else
                notif = New BNotif(Notification.Account)
            End If

            'Insere uma nova notificação por cada idioma tendo em conta os templates
            If Not Notification.MensagemModificada Then
                ' A notification whose message was changed through MensagemNotificacaoModificada
                ' skips the per-language path and is sent with its own subject and body.
                Dim template As Template = Nothing

                Try
                    ' The template id is read back from the ReplacementObject's TemplateID
                    ' property. Objects without that property, or with it empty, take the
                    ' single-message path below.
                    Dim templateId As Nullable(Of Integer) = BUtils.ACIntNullable(Notification?.ReplacementObject?.GetType()?.GetProperty("TemplateID")?.GetValue(Notification.ReplacementObject))
                    If templateId IsNot Nothing Then
                        ' The template is loaded inside the caller's transaction, together with
                        ' its languages and details.
                        template = GetTemplates(Transaction, New Template.Filter With {.Id = templateId}).FirstOrDefault
                    End If
                Catch ex As Exception
                    BError.LogSystemError(ex)
                End Try

                If template IsNot Nothing Then
                    ' Only recipients of the same language share an insert. The key is the code as
                    ' the database returns it, compared with case, so 'pt' and 'PT' would make two
                    ' groups.
                    Dim destinosPorLingua As New Dictionary(Of String, List(Of Notification.Destinatary))
                    ' The fallback language is the code of the language set on the first Company
                    ' row.
                    Dim defaultLanguage = BUtils.ACStr(DBHelper.ExecuteScalar(Transaction, "select top 1 Code from WLanguages where ID = (select top 1 IDLingua from Company)"))

                    For Each dest In Notification.Destinataries
                        Dim parameters As Object() = Nothing
                        DBHelper.LimpaParametros(parameters)
                        DBHelper.AdicionaParametros(parameters, "@ID", SqlDbType.Int, BUtils.ACInt(dest.EmployeeId))
                        DBHelper.AdicionaParametros(parameters, "@Email", SqlDbType.NVarChar, BUtils.ACStr(dest.Email))
                        DBHelper.AdicionaParametros(parameters, "@LinguaDefaultEmpresa", SqlDbType.VarChar, defaultLanguage)

                        ' A recipient's language is that of the first Colab row matching the
                        ' employee id or the email. When none matches, or the match has no
                        ' language, the company language is used. For example, two recipients in
                        ' language A and one in language B give two inserts.
                        Dim language As String = BUtils.ACStr(DBHelper.ExecuteScalar(Transaction, "select isnull((SELECT Code from WLanguages where ID =(Select Top 1 IDLingua from Colab where ID=@ID or Email=@Email)), @LinguaDefaultEmpresa)", parameters))
                        If Not destinosPorLingua.ContainsKey(language) Then
                            destinosPorLingua.Add(language, New List(Of Notification.Destinatary))
                        End If
                        destinosPorLingua(language).Add(dest)
                    Next

                    For Each languageId In destinosPorLingua.Keys
                        ' The constructor loads the template's default subject and body from the
                        ' database. A language entry with the same code, compared ignoring case,
                        ' then overrides both. The connection string is read back from the
                        ' transaction's connection, so it must still contain its password.
                        Dim notificationLingua As New Notification(Transaction.Connection.ConnectionString, template.Id) With {.ReplacementObject = Notification.ReplacementObject}
                        Dim templateLingua = template.Languages?.FirstOrDefault(Function(lingua) String.Equals(lingua.LanguageCode, languageId, StringComparison.InvariantCultureIgnoreCase))
                        If templateLingua IsNot Nothing Then
                            notificationLingua.Message = BUtils.ACStr(templateLingua.Template)
                            notificationLingua.Subject = BUtils.ACStr(templateLingua.Subject)
                        End If

                        ' The template is passed, so report bodies (Tipo 3), detail expansion
                        ' and QueryVariaveis are applied along with property and dictionary tags.
                        ParseNotification(notificationLingua, languageId, template, Transaction.Connection.ConnectionString)
                        ' Subjects are cut to 250 characters before insertion. Every language copy
                        ' gets the same attachments, type, module and record id.
                        retorno = notif.InserirNotificacao(Transaction, Left(notificationLingua.Subject, 250), notificationLingua.Message, Notification.SendDate, (From n In destinosPorLingua(languageId) Select New BNotif.NotifDest(n.EmployeeId, n.Email, n.Type)).ToList(), (From a In Notification.Attachments Select New BNotif.NotifAttach(a.Name, a.File)).ToList(), Notification.Tipo, Notification.ModuloId, Notification.RegistoId)
                    Next

                    ' Only the result of the last language's insert is returned.
                    Return retorno
                End If
            End If

            ' Single-message path: without a template, only property and dictionary tags are
            ' filled, and every recipient gets this one message.
            ParseNotification(Notification)
            retorno = notif.InserirNotificacao(Transaction, Left(Notification.Subject, 250), Notification.Message, Notification.SendDate, (From n In Notification.Destinataries Select New BNotif.NotifDest(n.EmployeeId, n.Email, n.Type)).ToList(), (From a In Notification.Attachments Select New BNotif.NotifAttach(a.Name, a.File)).ToList(), Notification.Tipo, Notification.ModuloId, Notification.RegistoId)
        Catch ex As Exception
            BError.LogSystemError(ex)
            retorno = False
        End Try
        Return retorno
    End Function

    ''' <summary>
    ''' Opens its own connection and transaction and commits only when the inner call returned a
    ''' positive value. A 0 result, which the inner overload returns after a logged failure, leaves
    ''' the transaction uncommitted, and closing the connection rolls it back.
    ''' </summary>
    Public Shared Function SetNotification(ByVal connectionString As String, ByVal notification As Notification) As Integer
        Dim retorno As Integer = 0
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing
        Dim csb As New SqlConnectionStringBuilder(connectionString)

        ' Keeps the password in the opened connection's ConnectionString; the transaction
        ' overloads read that string back to open further connections.
        csb.PersistSecurityInfo = True

        Try
            connection = New SqlConnection(csb.ConnectionString)
            connection.Open()

            ' Everything the inner call writes shares this one transaction, so all language copies
            ' are committed together or none is.
            transaction = connection.BeginTransaction()
            retorno = SetNotification(transaction, notification)

            If retorno > 0 Then
                transaction.Commit()
            End If
        Catch ex As Exception
            BError.LogSystemError(ex)
            ' The ?. covers a failure before the transaction exists, for example while opening the
            ' connection.
            transaction?.Rollback()
            retorno = False
        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Maps each exported notification type's Identifier to its Name. When several exports share an
    ''' Identifier, the first one found is kept, for example when an assembly sits both in the base
    ''' folder and in bin.
    ''' </summary>
    Public Shared Function GetNotificationAttributesTypes() As Dictionary(Of String, String)
        Dim ret As New Dictionary(Of String, String)
        For Each type In GetNotificationTypes()
            If Not ret.ContainsKey(type.Identifier) Then
                ret.Add(type.Identifier, type.Name)
            End If
        Next

        Return ret
    End Function

    Public Shared Function GetNotificationAttributes(ByVal type As String, ByVal template As INotificationAttributes) As Dictionary(Of String, KeyValuePair(Of String, Boolean))
        Return GetNotificationAttributes(type, template, Nothing)
    End Function
    ''' <summary>
    ''' Starts from the tag list of the type, then applies the template object's
    ''' PropertyDescriptions and dictionary properties. Keys are tags such as §Total§. Each value
    ''' pairs the text to show with a flag that is True only for ModeloDetalhe properties that have
    ''' no description.
    ''' </summary>
    Public Shared Function GetNotificationAttributes(ByVal type As String, ByVal template As INotificationAttributes, ByVal assemblyEspecifico As String) As Dictionary(Of String, KeyValuePair(Of String, Boolean))
        Dim ret As New Dictionary(Of String, KeyValuePair(Of String, Boolean))
        ret = GetNotificationAttributesEspecifico(type, assemblyEspecifico)

        If template IsNot Nothing Then
            If template.PropertyDescriptions IsNot Nothing Then
                'Adicionar Descrição à propriedade existente
                Dim dicDescricao As New Dictionary(Of String, String)
                ' Entries whose property name has a description are taken out and re-added after
                ' the loop with the description as text and the flag cleared. For example, §Total§
                ' → (Total, False) with description 'Order total' becomes §Total§ → ('Order
                ' total', False).
                For i As Integer = (ret.Count - 1) To 0 Step -1
                    Dim k As String = ret.Keys(i)
                    If template.PropertyDescriptions.ContainsKey(ret(k).Key) Then
                        dicDescricao.Add(k, template.PropertyDescriptions(ret(k).Key))
                        ret.Remove(k)
                    End If
                Next
                dicDescricao.ToList.ForEach(Sub(a) ret.Add(a.Key, New KeyValuePair(Of String, Boolean)(a.Value, False)))
            End If
        End If

        ' The first exported type with this Identifier decides which Dictionary(Of String, Object)
        ' properties exist. Their values are read from the template object passed in, and each
        ' entry offers a §Prop_Key§ tag described by PropertyDescriptions(Key) when present,
        ' otherwise by Prop_Key. The bare §Key§ form, which ParseNotification also fills, is not
        ' listed.
        GetNotificationTypes(assemblyEspecifico).Where(Function(n) n.Identifier = type).
          First().GetType.GetProperties.ToList().Where(Function(p) p.PropertyType Is GetType(Dictionary(Of String, Object))).ToList().
          ForEach(Sub(p As PropertyInfo)
                      Dim d As Dictionary(Of String, Object) = template.GetType().GetProperty(p.Name).GetValue(template)
                      For Each item In d
                          If template.PropertyDescriptions IsNot Nothing AndAlso template.PropertyDescriptions.ContainsKey(item.Key) Then
                              ret.Add($"§{p.Name}_{item.Key}§", New KeyValuePair(Of String, Boolean)(template.PropertyDescriptions(item.Key), False))
                          Else
                              ret.Add($"§{p.Name}_{item.Key}§", New KeyValuePair(Of String, Boolean)($"{p.Name}_{item.Key}", False))
                          End If
                      Next
                  End Sub)


        Return ret
    End Function

    ''' <summary>
    ''' Accepts the nine scalar types that can fill a tag: String, Date, Integer, Decimal and
    ''' Boolean, plus the nullable forms of Integer, Decimal, Date and Boolean. Any other type, such
    ''' as Long, Double or a list, never becomes a tag.
    ''' </summary>
    Public Shared Function IsValidPropertyType(ByVal [property] As PropertyInfo) As Boolean
        If [property].PropertyType Is GetType(String) OrElse [property].PropertyType Is GetType(Date) OrElse [property].PropertyType Is GetType(Integer) OrElse [property].PropertyType Is GetType(Decimal) OrElse [property].PropertyType Is GetType(Boolean) OrElse [property].PropertyType Is GetType(Nullable(Of Integer)) OrElse [property].PropertyType Is GetType(Nullable(Of Decimal)) OrElse [property].PropertyType Is GetType(Nullable(Of Date)) OrElse [property].PropertyType Is GetType(Nullable(Of Boolean)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the tags for a type, searched in the default catalog.
    ''' </summary>
    Public Shared Function GetNotificationAttributes(ByVal type As String) As Dictionary(Of String, KeyValuePair(Of String, Boolean))
        Return GetNotificationAttributesEspecifico(type, Nothing)
    End Function

    ''' <summary>
    ''' Builds tag → (property name, has ModeloDetalhe) for the first exported type whose Identifier
    ''' matches, over its valid scalar properties except Identifier and Name. The tag uses
    ''' DisplayName when set, so a property Total with DisplayName 'Value' is offered as §Value§,
    ''' while ParseNotification fills tags by property name. An unknown type gives an empty
    ''' dictionary, and two properties with the same tag text make ToDictionary throw.
    ''' </summary>
    Public Shared Function GetNotificationAttributesEspecifico(ByVal type As String, ByVal assemblyEspecifico As String) As Dictionary(Of String, KeyValuePair(Of String, Boolean))
        Dim ret As Dictionary(Of String, KeyValuePair(Of String, Boolean))
        Dim allClasses = GetNotificationTypes(assemblyEspecifico)

        If allClasses.Where(Function(n) n.Identifier = type).Any() Then
            ret = allClasses.Where(Function(n) n.Identifier = type).
                First().GetType.GetProperties.
                Where(Function(p) IsValidPropertyType(p) AndAlso Not {"Identifier", "Name"}.Contains(p.Name)).
                ToDictionary(Function(n) $"§{GetNomePropriedade(n)}§", Function(n) New KeyValuePair(Of String, Boolean)(n.Name,
                                                                                                                        System.Attribute.IsDefined(n, GetType(ModeloDetalhe))))
        Else
            ret = New Dictionary(Of String, KeyValuePair(Of String, Boolean))
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Returns the property's DisplayName when the attribute is present, otherwise its name.
    ''' </summary>
    Private Shared Function GetNomePropriedade(ByVal propriedade As PropertyInfo) As String
        Dim descricao = CType(propriedade.GetCustomAttribute(GetType(DisplayNameAttribute)), DisplayNameAttribute)
        If descricao IsNot Nothing Then
            Return descricao.DisplayName
        End If

        Return propriedade.Name
    End Function

#Region " Plugins "
    ''' <summary>
    ''' Adds one AssemblyCatalog for each file in path that matches filemask, loading each assembly
    ''' from the file's bytes. Files that are not .NET assemblies, or whose types fail to load, are
    ''' skipped silently. Other errors propagate, and assemblies with no MEF parts are not added.
    ''' </summary>
    Private Shared Sub SafeDirectoryCatalog(ByRef Cat As AggregateCatalog, ByVal path As String, ByVal filemask As String)
        Dim filenames As Object = Directory.EnumerateFiles(path, filemask)

        For Each _file In filenames
            Try
                ' Loading from bytes does not tie the assembly to its file; for example, its
                ' Location is empty.
                Dim asm = System.Reflection.Assembly.Load(File.ReadAllBytes(_file.ToString))
                Dim __catalog As New AssemblyCatalog(asm)
                If __catalog.Parts.ToList.Count > 0 Then
                    Cat.Catalogs.Add(__catalog)
                End If
            Catch ex As System.Reflection.ReflectionTypeLoadException
            Catch ex As BadImageFormatException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Catalog of the default plugin set, built on first use of ClassesNotificacoes.
    ''' </summary>
    Private Shared _ClassesNotificacoes As AggregateCatalog
    ''' <summary>
    ''' One catalog per specific assembly name, filled by GetCatalogEspecifico through GetOrAdd.
    ''' </summary>
    Private Shared ReadOnly CatalogosEspecificos As New System.Collections.Concurrent.ConcurrentDictionary(Of String, AggregateCatalog)

    ''' <summary>
    ''' Once built, the catalog is reused, so assemblies added to the folders afterwards are not
    ''' picked up by this property.
    ''' </summary>
    Public Shared ReadOnly Property ClassesNotificacoes As AggregateCatalog
        Get
            If _ClassesNotificacoes Is Nothing Then
                _ClassesNotificacoes = GetCatalog()
            End If

            Return _ClassesNotificacoes
        End Get
    End Property

    Private Shared Function GetCatalogEspecifico(ByVal assemblyEspecifico As String) As AggregateCatalog
        ' Path.Combine with a single argument returns it unchanged, so the application domain's
        ' base folder itself is searched.
        Dim base As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory)
        Dim catalog As New AggregateCatalog

        ' assemblyEspecifico is a file name without extension. GetNotificationTypes keeps the
        ' catalog per name, so the assembly is loaded once.
        SafeDirectoryCatalog(catalog, base, $"{assemblyEspecifico}.dll")

        Return catalog
    End Function
    ''' <summary>
    ''' Builds the default set. When a bin subfolder exists, its assemblies matching the prefix mask
    ''' and two named ones are scanned. Then the base folder is scanned with the prefix mask and
    ''' three named ones. An assembly found in both places is loaded twice, and its exports appear
    ''' twice.
    ''' </summary>
    Private Shared Function GetCatalog() As AggregateCatalog
        Dim base As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory)
        Dim catalog As New AggregateCatalog

        If System.IO.Directory.Exists(System.IO.Path.Combine(base, "bin")) Then
            SafeDirectoryCatalog(catalog, Path.Combine(base, "bin"), "Lanletia*.dll")
            SafeDirectoryCatalog(catalog, Path.Combine(base, "bin"), "ProcessoLaboratorial.dll")
            SafeDirectoryCatalog(catalog, Path.Combine(base, "bin"), "Parametrizacoes.dll")

        End If
        SafeDirectoryCatalog(catalog, base, "Lanletia*.dll")

        SafeDirectoryCatalog(catalog, base, "Constatacoes.dll")
        SafeDirectoryCatalog(catalog, base, "ProcessoLaboratorial.dll")
        SafeDirectoryCatalog(catalog, base, "Parametrizacoes.dll")

        Return catalog
    End Function

    Private Shared Function GetNotificationTypes() As Collection(Of INotificationAttributes)
        Return GetNotificationTypes(Nothing)
    End Function
    ''' <summary>
    ''' Each call creates a new CompositionContainer over a cached catalog, so the exported
    ''' notification type objects are created again on every call. An empty or null name selects the
    ''' default catalog.
    ''' </summary>
    Private Shared Function GetNotificationTypes(ByVal assemblyEspecifico As String) As Collection(Of INotificationAttributes)
        If String.IsNullOrEmpty(assemblyEspecifico) Then
            Dim compositionContainer As New CompositionContainer(ClassesNotificacoes)
            Return compositionContainer.GetExportedValues(Of INotificationAttributes)
        Else
            Dim compositionContainer As New CompositionContainer(CatalogosEspecificos.GetOrAdd(assemblyEspecifico, AddressOf GetCatalogEspecifico))
            Return compositionContainer.GetExportedValues(Of INotificationAttributes)
        End If
    End Function

#End Region

    ''' <summary>
    ''' Returns every template, with no filter.
    ''' </summary>
    Public Shared Function GetTemplates(ByVal Transaction As SqlTransaction) As List(Of Template)
        Return GetTemplates(Transaction, New Template.Filter)
    End Function

    ''' <summary>
    ''' Loads templates in three round trips: first the filtered template rows; then one batch with
    ''' the detail links and the language rows for those templates and their detail templates; then
    ''' the detail template rows. GetNewTemplate reads these by table index: 0 templates, 1 detail
    ''' links, 2 languages, 3 detail templates. Any failure is rethrown as BErrorException.
    ''' </summary>
    Public Shared Function GetTemplates(ByVal Transaction As SqlTransaction, ByVal Filter As Template.Filter) As List(Of Template)
        Dim templates As List(Of Template)

        Try
            Dim localDs As New DataSet
            Dim sb As New Text.StringBuilder
            Dim parameters As Object() = Nothing

            sb.AppendFormat("SELECT * FROM {0} ", TableName_Template)
            DBHelper.LimpaParametros(parameters)

            ' Each filter field that is set adds one condition; the first uses WHERE and the rest
            ' AND. For example, Type and Activo give 'WHERE Type = @Type AND Active = @Activo'. A
            ' null Filter, or an empty Type, applies no condition for that field.
            If Filter IsNot Nothing Then
                Dim first As Boolean = True

                If Filter.Id.HasValue Then
                    DBHelper.AdicionaParametros(parameters, "Id", SqlDbType.Int, Filter.Id)
                    sb.Append((If(first, "WHERE", "AND")) & " Id = @Id ")
                    first = False
                End If

                If Not String.IsNullOrEmpty(Filter.Type) Then
                    DBHelper.AdicionaParametros(parameters, "Type", SqlDbType.VarChar, Filter.Type)
                    sb.Append((If(first, "WHERE", "AND")) & " Type = @Type ")
                    first = False
                End If

                If Filter.Tipo.HasValue Then
                    DBHelper.AdicionaParametros(parameters, "Tipo", SqlDbType.Int, Filter.Tipo)
                    sb.Append((If(first, "WHERE", "AND")) & " Tipo = @Tipo ")
                    first = False
                End If

                If Filter.Activo.HasValue Then
                    DBHelper.AdicionaParametros(parameters, "Activo", SqlDbType.Bit, Filter.Activo)
                    sb.Append((If(first, "WHERE", "AND")) & " Active = @Activo ")
                    first = False
                End If

                If Filter.TemplateDefault.HasValue Then
                    DBHelper.AdicionaParametros(parameters, "@Default", SqlDbType.Bit, Filter.TemplateDefault)
                    sb.Append((If(first, "WHERE", "AND")) & " [Default] = @Default ")
                    first = False
                End If

                If Filter.Ids?.Any Then
                    ' Ids are written into the SQL as numbers; {3, 5} gives 'Id IN (3,5)'.
                    sb.Append((If(first, "WHERE", "AND")) & $" Id IN ({String.Join(",", Filter.Ids)})")
                    first = False
                End If
            End If

            DBHelper.FillDataSet(Transaction.Connection.ConnectionString, sb.ToString(), parameters, localDs, TableName_Template)

            Dim templateIds = (From row As DataRow In localDs.Tables(TableName_Template).Select(String.Empty, String.Empty, DataViewRowState.CurrentRows) Select CType(row("ID"), Integer)).ToList()

            ' When no template is found, -1 keeps the IN lists below from being empty, which would
            ' be invalid SQL. It matches no row as long as no template uses that id.
            If Not templateIds.Any Then
                templateIds.Add(-1)
            End If

            sb = New Text.StringBuilder
            sb.Append("select ")
            sb.Append("	TemplateId ")
            sb.Append("	,DetailTemplateId ")
            ' Each detail link takes the Type of the template it points to; ParseNotification
            ' matches that Type against the ModeloDetalhe identifier.
            sb.Append($"	,(SELECT Type FROM {TableName_Template} where Id=DetailTemplateId) Type ")
            sb.Append("from  ")
            sb.Append($"	{TableName_Detail} ")
            sb.Append("where ")
            ' Ids 4 and 7 give 'TemplateId in (4, 7) '.
            sb.Append($"TemplateId in ({String.Join(", ", templateIds.Select(Function(templateId) templateId))}) ")
            sb.Append("select ")
            sb.Append("	* ")
            sb.Append("from  ")
            sb.Append($"	{TableName_Language} ")
            sb.Append("where ")
            sb.Append($"TemplateId in ({String.Join(", ", templateIds.Select(Function(templateId) templateId))})")
            ' Languages of detail templates are loaded too, so detail blocks can be rendered in a
            ' recipient's language.
            sb.Append($" OR TemplateId in (SELECT DetailTemplateId FROM {TableName_Detail} WHERE TemplateId IN ({String.Join(", ", templateIds.Select(Function(templateId) templateId))})) ")

            DBHelper.FillDataSet(Transaction, sb.ToString(), parameters, localDs, TableName_Language)

            ' The detail links are the first result of the batch and are read here as Tables(1);
            ' only their target ids are needed to load the detail templates.
            Dim detailTemplateIds = (From row As DataRow In localDs.Tables(1).Select(String.Empty, String.Empty, DataViewRowState.CurrentRows) Select CType(row("DetailTemplateId"), Integer)).ToList()
            If Not detailTemplateIds.Any Then
                detailTemplateIds.Add(-1)
            End If

            sb = New Text.StringBuilder
            sb.Append("select ")
            sb.Append("	* ")
            sb.Append("from  ")
            sb.Append($"	{TableName_Template} ")
            sb.Append("where ")
            sb.Append($"Id in ({String.Join(", ", detailTemplateIds.Select(Function(templateId) templateId))})")

            ' Detail templates land in table index 3. They do not become results of their own;
            ' they are only attached to the links that point at them.
            DBHelper.FillDataSet(Transaction, sb.ToString(), parameters, localDs, TableName_Detail)

            ' Only rows from the first query become results. Each top-level template gets its own
            ' empty list of loaded detail ids, which GetNewTemplate uses to stop on cycles.
            templates = (From CurrentRow As DataRow In localDs.Tables(TableName_Template).Select().AsEnumerable Select Template.GetNewTemplate(CurrentRow, localDs, New List(Of Integer))).ToList
        Catch ex As Exception
            Throw New BErrorException(ex)
        End Try

        Return templates
    End Function

    ''' <summary>
    ''' Returns Nothing when no template has this id, and also when loading fails, because the
    ''' connection overload returns an empty list on errors.
    ''' </summary>
    Public Shared Function GetTemplate(ByVal connectionString As String, ByVal id As Integer) As Template
        Return GetTemplates(connectionString, New Template.Filter With {.Id = id}).FirstOrDefault
    End Function

    Public Shared Function GetTemplates(ByVal connectionString As String) As List(Of Template)
        Return GetTemplates(connectionString, New Template.Filter)
    End Function

    ''' <summary>
    ''' On any failure this logs, rolls back and returns an empty list. The exception is not
    ''' rethrown.
    ''' </summary>
    Public Shared Function GetTemplates(ByVal connectionString As String, ByVal filter As Template.Filter) As List(Of Template)
        Dim templates As New List(Of Template)
        Dim csb As New SqlConnectionStringBuilder(connectionString)
        csb.PersistSecurityInfo = True
        Dim transaction As SqlTransaction = Nothing
        Dim conn As SqlConnection = Nothing

        Try
            conn = New SqlConnection(csb.ConnectionString)
            conn.Open()
            transaction = conn.BeginTransaction

            templates = GetTemplates(transaction, filter)

            ' The transaction only reads, and committing it simply ends it.
            transaction.Commit()
        Catch ex As Exception
            BError.LogSystemError(ex)
            transaction?.Rollback()
        Finally
            conn.Close()
            transaction = Nothing
        End Try

        Return templates
    End Function

    ''' <summary>
    ''' On error this logs and returns False instead of throwing.
    ''' </summary>
    Public Shared Function HasTemplatesByType(ByVal connectionString As String, ByVal type As String) As Boolean
        Dim hasTemplates As Boolean = False
        Dim csb As New SqlConnectionStringBuilder(connectionString)
        csb.PersistSecurityInfo = True
        Dim transaction As SqlTransaction = Nothing
        Dim conn As SqlConnection = Nothing

        Try
            conn = New SqlConnection(csb.ConnectionString)
            conn.Open()
            transaction = conn.BeginTransaction

            hasTemplates = HasTemplatesByType(transaction, type)

            transaction.Commit()
        Catch ex As Exception
            BError.LogSystemError(ex)
            transaction?.Rollback()
        Finally
            conn.Close()
            transaction = Nothing
        End Try

        Return hasTemplates
    End Function

    ''' <summary>
    ''' True when at least one active template has this Type; errors are rethrown as
    ''' BErrorException.
    ''' </summary>
    Public Shared Function HasTemplatesByType(ByVal transaction As SqlTransaction, ByVal type As String) As Boolean
        Try
            Dim sb As New Text.StringBuilder
            Dim parameters As Object() = Nothing
            DBHelper.LimpaParametros(parameters)
            DBHelper.AdicionaParametros(parameters, "Type", SqlDbType.VarChar, type)

            sb.AppendFormat("SELECT count(*) FROM {0} where Type=@Type and Active=1", TableName_Template)

            Return BUtils.ACInt(DBHelper.ExecuteScalar(transaction, sb.ToString, parameters)) > 0
        Catch ex As Exception
            Throw New BErrorException(ex)
        End Try
    End Function


    ''' <summary>
    ''' Validates, then inserts or updates the template row and makes the language and detail rows
    ''' match CurrentLanguages and Details, through data adapters bound to the transaction.
    ''' Validation errors are collected together, so an empty name and an empty subject give two
    ''' errors and nothing is written. The default-template check reads through a separate
    ''' connection and does not see uncommitted changes of this transaction.
    ''' </summary>
    Public Shared Function SetTemplate(ByVal transaction As SqlTransaction, ByVal userId As Integer,
                                       ByVal template As Template) As BError
        Dim ret As New BError

        If String.IsNullOrEmpty(template.Description) Then
            ret.SetError("Não definiu o nome do template.", BError.enumErrorType.Validate)
        End If

        ' Template and Subject read the default language, so these checks test the default texts,
        ' not the per-language ones.
        If String.IsNullOrEmpty(template.Template) Then
            ret.SetError("Não definiu a estrutura do template.", BError.enumErrorType.Validate)
        End If

        If String.IsNullOrEmpty(template.Subject) Then
            ret.SetError("Não definiu um assunto para o template.", BError.enumErrorType.Validate)
        End If

        Dim templates = GetTemplatesDefaultPorTipo(transaction.Connection.ConnectionString, template.Type)
        ' GetTemplates ignores an empty Type filter and returns the defaults of every type; this
        ' step narrows them to templates without a type.
        If String.IsNullOrEmpty(template.Type) Then templates = templates?.Where(Function(templateDefault) String.IsNullOrEmpty(templateDefault.Type)).ToList
        ' Only a template marked default is checked, and it excludes itself by id, so re-saving
        ' the current default passes. One other default produces the single-id message; several
        ' produce a comma-separated list of ids.
        If templates IsNot Nothing AndAlso templates.Any(Function(templateDefault) templateDefault.Id <> template.Id) AndAlso template.TemplateDefault Then
            Dim itens = templates.Where(Function(templateDefault) templateDefault.Id <> template.Id).ToList
            If itens.Count = 1 Then
                ret.SetArgs(ret.SetError("O template com identificador: {0} já está definido como default para o tipo selecionado.", BError.enumErrorType.Validate), itens(0).Id, BError.enumArgType.Value)
            Else
                ret.SetArgs(ret.SetError("Os templates com identificadores: {0} já estão definidos como default para o tipo selecionado.", BError.enumErrorType.Validate), String.Join(",", itens.Select(Function(templateDefault) templateDefault.Id)), BError.enumArgType.Value)
            End If
        End If

        If Not ret.HasErrors Then
            Dim localDs As New DataSet()

            ' One adapter per table, keyed by table name; all three later run Update on the same
            ' change set.
            Dim da As New Dictionary(Of String, SqlDataAdapter)
            DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, da,
                                    localDs, TableName_Template)
            DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, da,
                                    localDs, TableName_Language)
            DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, da,
                                    localDs, TableName_Detail)
            BDataSet.SetDefaultsBasicos(localDs)

            Dim parameters As Object() = Nothing

            DBHelper.LimpaParametros(parameters)
            ' The same Id parameter filters all three loads, so the dataset holds only this
            ' template's rows.
            DBHelper.AdicionaParametros(parameters, "Id", SqlDbType.Int, template.Id)

            DBHelper.FillDataSet(transaction.Connection.ConnectionString, $"SELECT * FROM {TableName_Template} WHERE Id = @Id",
                                 parameters, localDs, TableName_Template)
            DBHelper.FillDataSet(transaction.Connection.ConnectionString, $"select * from {TableName_Language} where TemplateId=@Id",
                                 parameters, localDs, TableName_Language)
            DBHelper.FillDataSet(transaction.Connection.ConnectionString, $"select * from {TableName_Detail} where TemplateId=@Id",
                                 parameters, localDs, TableName_Detail)

            ' Insert mode applies when no row with this id exists, which covers Id 0 and ids not
            ' yet in the table.
            Dim insert_mode As Boolean = insert_mode OrElse localDs.Tables(0).Rows.Count = 0
            Dim dbDate As Date = GetDataBD(transaction)
            Dim now As Date = BUtils.GetDataHoraAtual(transaction)

            Dim row As DataRow = Nothing

            If insert_mode Then 'In Insert
                row = localDs.Tables(TableName_Template).NewRow
                If template.Id = 0 Then
                    ' A new id is the highest id below 8999 plus one, so ids 1, 2 and 9000 give 3.
                    ' UPDLOCK and HOLDLOCK hold the rows read until the transaction ends, so
                    ' another transaction doing the same read waits. A caller-supplied id is kept.
                    template.Id = DBHelper.ExecuteScalar(transaction, $"SELECT ISNULL(MAX(Id), 0) + 1 FROM {TableName_Template} WITH (UPDLOCK, HOLDLOCK) WHERE Id < 8999")
                End If
                ' Template stamps use the time from BUtils.GetDataHoraAtual, while the language
                ' rows below use the server's getdate().
                row("UtCriacao") = userId
                row("DataCriacao") = now
            Else 'In Update
                row = localDs.Tables(TableName_Template).Rows(0)
            End If

            row("UtAlt") = userId
            row("DataAlt") = now

            row("Id") = template.Id
            row("Description") = template.Description
            row("QueryVariaveis") = BUtils.ACNullableStr(template.QueryVariaveis)
            row("ContaEnvioDefault") = BUtils.ACNullableInt(template.ContaEnvioDefault)
            row("Template") = template.Template
            row("Active") = template.Active
            row("Default") = template.TemplateDefault
            row("Subject") = template.Subject
            ' A null Type is stored, and kept on the object, as an empty string; the empty-type
            ' default check above relies on this.
            If template.Type Is Nothing Then template.Type = String.Empty
            row("Type") = template.Type
            row("Tipo") = template.Tipo
            row("ListagemId") = BUtils.ACNullableInt(template.ListagemId)

            If insert_mode Then
                localDs.Tables(TableName_Template).Rows.Add(row)
            Else
                ' In update mode the row already is Rows(0), so copying its own ItemArray leaves
                ' the values set above unchanged.
                localDs.Tables(TableName_Template).Rows(0).ItemArray = row.ItemArray
            End If

            ' The id as text; CInt converts it back when filling child rows, so children of a new
            ' template get the id chosen above.
            Dim pID As String = row("ID")

            If Not ret.HasErrors Then
                ' Deletes this template's language rows whose (TemplateId, LanguageCode) pair is
                ' not in CurrentLanguages. The default language never has a row here, because its
                ' texts live in the template row itself.
                localDs.Tables(TableName_Language).Select().ToList().
                ForEach(Sub(r)
                            If Not template.CurrentLanguages.Any(Function(l) l.TemplateId = CInt(r("TemplateId")) AndAlso
                                                          l.LanguageCode = CStr(r("LanguageCode"))) Then
                                ' Delete only marks the row; the adapter removes it from the
                                ' database during Update below.
                                r.Delete()
                            End If
                        End Sub)

                template.CurrentLanguages.ForEach(Sub(line)
                                                      ' Each non-default language is upserted by code and
                                                      ' template id. A language whose TemplateId is still
                                                      ' 0 finds no row and is inserted with the template's
                                                      ' id.
                                                      Dim filtroString As String = $"LanguageCode='{line.LanguageCode}' And TemplateId='{line.TemplateId}'"
                                                      ' CurrentRows leaves out the rows just marked as
                                                      ' deleted.
                                                      Dim insertModeLanguage As Boolean = localDs.Tables(TableName_Language).Select(filtroString, String.Empty, DataViewRowState.CurrentRows).Length = 0
                                                      Dim languageRow As DataRow = Nothing

                                                      If insertModeLanguage Then
                                                          languageRow = localDs.Tables(TableName_Language).NewRow
                                                          languageRow("TemplateId") = CInt(pID)
                                                          languageRow("UtCriacao") = userId
                                                          languageRow("DataCriacao") = dbDate
                                                      Else
                                                          languageRow = localDs.Tables(TableName_Language).Select(filtroString, String.Empty, DataViewRowState.CurrentRows)(0)
                                                      End If

                                                      languageRow("UtAlt") = userId
                                                      languageRow("DataAlt") = dbDate

                                                      Dim templateLanguageLine As Template.Language = line

                                                      languageRow("LanguageCode") = BUtils.ACStr(templateLanguageLine.LanguageCode)
                                                      languageRow("Subject") = BUtils.ACStr(templateLanguageLine.Subject)
                                                      languageRow("Template") = BUtils.ACStr(templateLanguageLine.Template)
                                                      templateLanguageLine = Nothing

                                                      If insertModeLanguage Then
                                                          localDs.Tables(TableName_Language).Rows.Add(languageRow)
                                                      Else
                                                          localDs.Tables(TableName_Language).Select(filtroString, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = languageRow.ItemArray
                                                      End If
                                                  End Sub)
            End If

            '**************************

            If Not ret.HasErrors Then
                ' Detail links are synced the same way, keyed by (TemplateId, DetailTemplateId).
                localDs.Tables(TableName_Detail).Select().ToList().
                ForEach(Sub(r)
                            If Not template.Details.Any(Function(d) d.TemplateId = CInt(r("TemplateId")) AndAlso
                                                          d.DetailTemplateId = CInt(r("DetailTemplateId"))) Then
                                r.Delete()
                            End If
                        End Sub)


                template.Details.ForEach(Sub(line)
                                             Dim filtroString As String = $"DetailTemplateId='{line.DetailTemplateId}' And TemplateId='{line.TemplateId}'"

                                             Dim insert_mode_detail As Boolean = localDs.Tables(TableName_Detail).Select(filtroString, String.Empty, DataViewRowState.CurrentRows).Length = 0
                                             Dim detailRow As DataRow = Nothing

                                             If insert_mode_detail Then
                                                 detailRow = localDs.Tables(TableName_Detail).NewRow
                                                 detailRow("TemplateId") = CInt(pID)
                                             Else
                                                 detailRow = localDs.Tables(TableName_Detail).Select(filtroString, String.Empty, DataViewRowState.CurrentRows)(0)
                                             End If

                                             ' Only DetailTemplateId is stored; a link's Type is
                                             ' not a column and is read from the linked template
                                             ' when loading.
                                             detailRow("DetailTemplateId") = BUtils.ACInt(line.DetailTemplateId)

                                             If insert_mode_detail Then
                                                 localDs.Tables(TableName_Detail).Rows.Add(detailRow)
                                             Else
                                                 localDs.Tables(TableName_Detail).Select(filtroString, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = detailRow.ItemArray
                                             End If
                                         End Sub)
            End If

            '**************************

            ' now update all tables
            da.Keys.ToList.ForEach(Sub(k) DBHelper.SetDataAdapterTransaction(da(k), transaction))

            ' GetChanges holds only added, changed and deleted rows, and null means there is
            ' nothing to write. Each adapter runs Update over the whole change set.
            Dim additions As DataSet = localDs.GetChanges()
            If additions IsNot Nothing Then
                For Each key In da.Keys
                    da(key).Update(additions)
                Next
            End If

            ' Success reports a created or an edited record according to the mode chosen above.
            If insert_mode Then
                ret.SetSuccess(BError.enumOperSuccess.CreatedRecord)
            Else
                ret.SetSuccess(BError.enumOperSuccess.EditedRecord)
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Commits even when the inner call returned validation errors, in which case nothing was
    ''' written. An exception rolls back and is added to the returned errors.
    ''' </summary>
    Public Shared Function SetTemplate(ByVal connectionString As String, ByVal userId As Integer,
                                       ByVal template As Template) As BError
        Dim ret As New BError
        Dim csb As New SqlConnectionStringBuilder(connectionString)
        Dim transaction As SqlTransaction = Nothing
        Dim conn As SqlConnection = Nothing

        csb.PersistSecurityInfo = True

        Try
            conn = New SqlConnection(csb.ConnectionString)
            conn.Open()
            transaction = conn.BeginTransaction

            ret = SetTemplate(transaction, userId, template)

            transaction.Commit()
        Catch ex As Exception
            transaction?.Rollback()
            ret.SetError(ex)
        Finally
            conn.Close()
            transaction = Nothing
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Returns the default templates of one Type; an empty tipo returns the defaults of every type,
    ''' because the filter skips an empty Type.
    ''' </summary>
    Public Shared Function GetTemplatesDefaultPorTipo(conexao As String, tipo As String) As List(Of Template)
        Return GetTemplates(conexao, New Template.Filter With {.Type = tipo, .TemplateDefault = True})
    End Function

    ''' <summary>
    ''' Uses the database server's current time, so stamps do not depend on the client clock.
    ''' </summary>
    Public Shared Function GetDataBD(ByVal transaction As SqlTransaction) As Date

        Dim sb As New Text.StringBuilder

        sb.Append("select ")
        sb.Append(" getdate() ")

        Return DBHelper.ExecuteScalar(transaction, sb.ToString)

    End Function

    ''' <summary>
    ''' Deletes the template row by id through a data adapter in the caller's transaction. A missing
    ''' id gives a validation error and no write.
    ''' </summary>
    Public Shared Function DeleteTemplate(ByVal transaction As SqlTransaction, ByVal templateId As Integer) As BError
        Dim ret As New BError
        Dim localDs As New DataSet

        Dim da As New Dictionary(Of String, SqlDataAdapter)
        DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, da, localDs, TableName_Template)
        DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, da, localDs, TableName_Language)
        Dim parameters As Object() = Nothing

        DBHelper.LimpaParametros(parameters)
        DBHelper.AdicionaParametros(parameters, "Id", SqlDbType.Int, templateId)
        DBHelper.FillDataSet(transaction.Connection.ConnectionString, $"SELECT * FROM {TableName_Template} WHERE Id = @Id", parameters, localDs, TableName_Template)
        DBHelper.FillDataSet(transaction.Connection.ConnectionString, $"select * from {TableName_Language} where TemplateId=@Id", parameters, localDs, TableName_Language)

        If localDs.Tables(0).Rows.Count > 0 Then
            localDs.Tables(TableName_Template).Rows(0).Delete()
        Else
            ret.SetError("O registo não existe.", BError.enumErrorType.Validate)
        End If


        If ret.HasNoErrors Then

            da.Keys.ToList.ForEach(Sub(k) DBHelper.SetDataAdapterTransaction(da(k), transaction))

            Dim additions As DataSet = localDs.GetChanges()
            If additions IsNot Nothing Then
                For Each key In da.Keys
                    da(key).Update(additions)
                Next
            End If

            ret.SetSuccess(BError.enumOperSuccess.DeletedRecord)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Commits after the inner call; on an exception it rolls back and records the exception in the
    ''' result.
    ''' </summary>
    Public Shared Function DeleteTemplate(ByVal connectionString As String, ByVal templateId As Integer) As BError
        Dim ret As New BError
        Dim csb As New SqlConnectionStringBuilder(connectionString)
        Dim transaction As SqlTransaction = Nothing
        Dim conn As SqlConnection = Nothing

        csb.PersistSecurityInfo = True

        Try

            conn = New SqlConnection(csb.ConnectionString)
            conn.Open()
            transaction = conn.BeginTransaction

            ret = DeleteTemplate(transaction, templateId)

            transaction.Commit()
        Catch ex As Exception
            transaction?.Rollback()
            ret.SetError(ex)
        Finally
            conn.Close()
            transaction = Nothing
        End Try

        Return ret
    End Function

    Public Shared Function GetAccounts(ByVal transaction As SqlTransaction) As List(Of Account)
        Return GetAccounts(transaction, New Account.Filter)
    End Function

    ''' <summary>
    ''' Reads the accounts that match the filter. ID is written into the SQL as a number. IsDefault
    ''' is always created as a parameter but is only used when set. The first columns are cast
    ''' directly and must not be null, while the later ones go through BUtils conversions.
    ''' </summary>
    Public Shared Function GetAccounts(ByVal transaction As SqlTransaction, ByVal filter As Account.Filter) As List(Of Account)
        Dim ret As List(Of Account)

        Try
            Dim localDs As New DataSet
            Dim sb As New Text.StringBuilder

            Dim parameters As Object() = Nothing
            DBHelper.LimpaParametros(parameters)
            DBHelper.AdicionaParametros(parameters, "@IsDefault", SqlDbType.Bit, BUtils.ACNullableBool(filter.IsDefault))

            sb.AppendFormat("SELECT * FROM {0} WHERE 1=1", TableName_Account)

            If filter IsNot Nothing Then
                If filter.ID.HasValue Then
                    sb.AppendFormat(" AND ID = {0}", filter.ID)
                End If
                If filter.IsDefault.HasValue Then
                    sb.Append(" AND IsDefault = @IsDefault")
                End If
            End If

            DBHelper.FillDataSet(transaction.Connection.ConnectionString, sb.ToString(), parameters, localDs, TableName_Account)

            ret = (From CurrentRow As DataRow In localDs.Tables(TableName_Account).Select().AsEnumerable Select New Account() With {.ID = CType(CurrentRow("ID"), Integer),
                                                                                                                               .Descr = CType(CurrentRow("Descr"), String),
                                                                                                                               .SMTPFrom = CType(CurrentRow("SMTPFrom"), String),
                                                                                                                               .SMTPHost = CType(CurrentRow("SMTPHost"), String),
                                                                                                                               .SMTPPort = CType(CurrentRow("SMTPPort"), Integer),
                                                                                                                               .SMTPUserName = CType(CurrentRow("SMTPUserName"), String),
                                                                                                                               .SMTPPassword = CType(CurrentRow("SMTPPassword"), String),
                                                                                                                               .IsDefault = CType(CurrentRow("IsDefault"), Boolean),
                                                                                                                               .EnableSSL = CType(CurrentRow("EnableSSL"), Boolean),
                                                                                                                               .DefaultBCCs = BUtils.ACStr(CurrentRow("DefaultBCC")),
                                                                                                                               .DefaultCCs = BUtils.ACStr(CurrentRow("DefaultCC")),
                                                                                                                               .EmailType = CType(BUtils.ACInt(CurrentRow("EmailType")), Account.EmailTypes),
                                                                                                                               .ReadReceipt = BUtils.ACBool(CurrentRow("ReadReceipt")),
                                                                                                                               .Tls = CType(BUtils.ACIntNullable(CurrentRow("Tls")), Nullable(Of BNotif.TlsTypes)),
                                                                                                                               .TargetName = BUtils.ACStr(CurrentRow("TargetName"))
                                                                                                                           }
                                                                  ).ToList
        Catch ex As Exception
            Throw New BErrorException(ex)
        End Try

        Return ret
    End Function

    Public Shared Function GetAccounts(ByVal connectionString As String) As List(Of Account)
        Return GetAccounts(connectionString, New Account.Filter)
    End Function

    ''' <summary>
    ''' On error this logs and returns an empty list instead of throwing.
    ''' </summary>
    Public Shared Function GetAccounts(ByVal connectionString As String, ByVal filter As Account.Filter) As List(Of Account)
        Dim accounts As New List(Of Account)
        Dim csb As New SqlConnectionStringBuilder(connectionString)
        Dim transaction As SqlTransaction = Nothing
        Dim conn As SqlConnection = Nothing

        csb.PersistSecurityInfo = True

        Try
            conn = New SqlConnection(csb.ConnectionString)
            conn.Open()
            transaction = conn.BeginTransaction

            accounts = GetAccounts(transaction, filter)

            transaction.Commit()
        Catch ex As Exception
            BError.LogSystemError(ex)
            transaction?.Rollback()
        Finally
            conn.Close()
            transaction = Nothing
        End Try

        Return accounts
    End Function

    ''' <summary>
    ''' Validates, then inserts or updates one account row. All validation messages are collected
    ''' before any write, and exceptions during the write come back in the BError instead of being
    ''' thrown.
    ''' </summary>
    Public Shared Function SetAccount(ByVal transaction As SqlTransaction, ByVal account As Account) As BError
        Dim ret As New BError

        If String.IsNullOrEmpty(account.Descr) Then
            ret.SetError("Não definiu um assunto para a conta.", BError.enumErrorType.Validate)
        End If

        If String.IsNullOrEmpty(account.SMTPFrom) Then
            ret.SetError("Não definiu um valor para o SMTP From.", BError.enumErrorType.Validate)
        End If

        If String.IsNullOrEmpty(account.SMTPHost) Then
            ret.SetError("Não definiu um valor para o SMTP Host", BError.enumErrorType.Validate)
        End If

        ' The port must be between 1 and 65535; 0 and 70000 fail, 587 passes.
        If (account.SMTPPort <= 0 OrElse account.SMTPPort > 65535) Then
            ret.SetError("O valor SMTP Port tem que ser superior a 0 e inferior a 65535.", BError.enumErrorType.Validate)
        End If

        If String.IsNullOrEmpty(account.SMTPUserName) Then
            ret.SetError("Não definiu um valor para o SMTP Username", BError.enumErrorType.Validate)
        End If


        ' Only one account may be the default: saving an account as default fails while another
        ' account, excluded by ID, has IsDefault set.
        If account.IsDefault Then
            Dim accountsTmp = GetAccounts(transaction)
            If accountsTmp.Any(Function(p) p.ID <> account.ID AndAlso p.IsDefault = True) Then
                ret.SetError("Já Existe uma conta default.", BError.enumErrorType.Validate)
            End If
        End If

        Try
            If Not ret.HasErrors Then
                Dim localDs As New DataSet
                Dim da As New Dictionary(Of String, SqlDataAdapter)
                DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, da, localDs, TableName_Account)

                Dim parameters As Object() = Nothing

                DBHelper.LimpaParametros(parameters)
                DBHelper.AdicionaParametros(parameters, "Id", SqlDbType.Int, account.ID)

                DBHelper.FillDataSet(transaction.Connection.ConnectionString, $"SELECT * FROM {TableName_Account} WHERE Id = @Id", parameters, localDs, TableName_Account)

                ' Insert mode applies when no account with this ID exists, for example ID 0 for a
                ' new account.
                Dim insert_mode As Boolean = localDs.Tables(0).Rows.Count = 0
                Dim row As DataRow = Nothing

                If insert_mode Then 'In Insert
                    row = localDs.Tables(TableName_Account).NewRow
                Else 'In Update
                    row = localDs.Tables(TableName_Account).Rows(0)
                End If

                If insert_mode Then
                    ' A new ID is the current maximum plus one, read under UPDLOCK and HOLDLOCK
                    ' inside the transaction; unlike templates, no upper bound limits the ids
                    ' considered.
                    account.ID = DBHelper.ExecuteScalar(transaction, $"SELECT ISNULL(MAX(Id), 0) + 1 FROM {TableName_Account} WITH (UPDLOCK, HOLDLOCK)")
                End If

                row("ID") = account.ID
                row("Descr") = account.Descr
                row("SMTPFrom") = account.SMTPFrom
                row("SMTPHost") = account.SMTPHost
                row("SMTPPort") = account.SMTPPort
                row("SMTPUserName") = account.SMTPUserName
                row("SMTPPassword") = BUtils.ACStr(account.SMTPPassword)
                row("IsDefault") = account.IsDefault
                row("EnableSSL") = account.EnableSSL
                row("DefaultCC") = account.DefaultCCs
                row("DefaultBCC") = account.DefaultBCCs
                row("EmailType") = account.EmailType
                row("ReadReceipt") = account.ReadReceipt
                ' Tls is stored as its integer value, or as null when not set.
                row("Tls") = BUtils.ACNullableInt(account.Tls)
                row("TargetName") = account.TargetName

                If insert_mode Then
                    localDs.Tables(TableName_Account).Rows.Add(row)
                Else
                    localDs.Tables(TableName_Account).Rows(0).ItemArray = row.ItemArray
                End If

                ' now update all tables
                da.Keys.ToList.ForEach(Sub(k) DBHelper.SetDataAdapterTransaction(da(k), transaction))

                Dim additions As DataSet = localDs.GetChanges()
                If additions IsNot Nothing Then
                    For Each key In da.Keys
                        da(key).Update(additions)
                    Next
                End If

                If insert_mode Then
                    ret.SetSuccess(BError.enumOperSuccess.CreatedRecord)
                Else
                    ret.SetSuccess(BError.enumOperSuccess.EditedRecord)
                End If
            End If

        Catch ex As Exception
            ret.SetError(ex)
            Return ret
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Commits after the inner call whatever it returned; a failed validation has written nothing.
    ''' </summary>
    Public Shared Function SetAccount(ByVal connectionString As String, ByVal account As Account) As BError
        Dim ret As New BError
        Dim csb As New SqlConnectionStringBuilder(connectionString)
        Dim transaction As SqlTransaction = Nothing
        Dim conn As SqlConnection = Nothing

        csb.PersistSecurityInfo = True

        Try
            conn = New SqlConnection(csb.ConnectionString)
            conn.Open()
            transaction = conn.BeginTransaction

            ret = SetAccount(transaction, account)

            transaction.Commit()
        Catch ex As Exception
            transaction?.Rollback()
            ret.SetError(ex)
        Finally
            conn.Close()
            transaction = Nothing
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Deletes the account row by id within the caller's transaction; a missing id gives a
    ''' validation error.
    ''' </summary>
    Public Shared Function DeleteAccount(ByVal transaction As SqlTransaction, ByVal accountID As Integer) As BError
        Dim ret As New BError
        Dim localDs As New DataSet

        Dim da As New Dictionary(Of String, SqlDataAdapter)
        DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, da, localDs, TableName_Account)

        BDataSet.SetDefaultsBasicos(localDs)

        Dim parameters As Object() = Nothing

        DBHelper.LimpaParametros(parameters)
        DBHelper.AdicionaParametros(parameters, "Id", SqlDbType.Int, accountID)

        DBHelper.FillDataSet(transaction.Connection.ConnectionString, $"SELECT * FROM {TableName_Account} WHERE Id = @Id", parameters, localDs, TableName_Account)

        If localDs.Tables(0).Rows.Count > 0 Then
            localDs.Tables(TableName_Account).Rows(0).Delete()
        Else
            ret.SetError("O registo não existe.", BError.enumErrorType.Validate)
        End If


        If Not ret.HasErrors Then
            da.Keys.ToList.ForEach(Sub(k) DBHelper.SetDataAdapterTransaction(da(k), transaction))

            Dim additions As DataSet = localDs.GetChanges()
            If additions IsNot Nothing Then
                For Each key In da.Keys
                    da(key).Update(additions)
                Next
            End If
            ret.SetSuccess(BError.enumOperSuccess.DeletedRecord)
        End If

        Return ret

    End Function

    Public Shared Function DeleteAccount(ByVal connectionString As String, ByVal accountID As Integer) As BError
        Dim ret As New BError
        Dim csb As New SqlConnectionStringBuilder(connectionString)
        Dim transaction As SqlTransaction = Nothing
        Dim conn As SqlConnection = Nothing

        csb.PersistSecurityInfo = True

        Try

            conn = New SqlConnection(csb.ConnectionString)
            conn.Open()
            transaction = conn.BeginTransaction

            ret = DeleteAccount(transaction, accountID)

            transaction.Commit()
        Catch ex As Exception
            transaction?.Rollback()
            ret.SetError(ex)
        Finally
            conn.Close()
            transaction = Nothing
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Runs the same checks as SetAccount plus a target address, then sends a message with subject
    ''' and body 'Test!' through BNotif.SendMessages using the account's own settings. Nothing is
    ''' read from or written to the database.
    ''' </summary>
    Public Shared Function TestAccount(account As Account) As BError
        Dim ret As New BError

        If String.IsNullOrEmpty(account.Descr) Then
            ret.SetError("Não definiu um nome para a conta.", BError.enumErrorType.Validate)
        End If

        If String.IsNullOrEmpty(account.SMTPFrom) Then
            ret.SetError("Não definiu um valor para o SMTP From.", BError.enumErrorType.Validate)
        End If

        If String.IsNullOrEmpty(account.SMTPHost) Then
            ret.SetError("Não definiu um valor para o SMTP Host", BError.enumErrorType.Validate)
        End If

        If (account.SMTPPort <= 0 OrElse account.SMTPPort > 65535) Then
            ret.SetError("O valor SMTP Port tem que ser superior a 0 e inferior a 65535.", BError.enumErrorType.Validate)
        End If

        If String.IsNullOrEmpty(account.SMTPUserName) Then
            ret.SetError("Não definiu um valor para o SMTP Username", BError.enumErrorType.Validate)
        End If

        If String.IsNullOrEmpty(account.TestAccountEmail) Then
            ret.SetError("Não definiu o email da conta para onde será enviado o email de teste.", BError.enumErrorType.Validate)
        End If

        If Not ret.HasErrors Then
            Try
                Dim notif = New BNotif.SendMessages
                ' The default CC and BCC strings are split on ';' into lists. A send failure comes
                ' back as a validation error holding the exception message.
                notif.Send(account.SMTPHost, account.SMTPPort, account.SMTPUserName, BUtils.ACStr(account.SMTPPassword), account.SMTPFrom, "Test!", Nothing, "Test!", {account.TestAccountEmail}.ToList(), account.DefaultCCs.Split(";").ToList(), account.DefaultBCCs.Split(";").ToList(), New Dictionary(Of String, Byte()), account.EnableSSL, account.ReadReceipt, account.Tls, account.TargetName)
            Catch ex As Exception
                ret.SetError(ex.Message, BError.enumErrorType.Validate)
            End Try
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Checks one or several addresses and returns a BError whose messages come from the Errors
    ''' resources; no error means the value is valid. Null counts as empty, and an empty value
    ''' passes unless mandatory is set.
    ''' </summary>
    Public Shared Function IsValidEmail(email As String, Optional multipleEmails As Boolean = True, Optional mandatory As Boolean = False) As BError
        Dim ret As New BError
        Try
            If IsNothing(email) Then
                email = String.Empty
            End If

            email = Trim(email)

            If mandatory AndAlso email.Length = 0 Then
                ret.SetError(My.Resources.Errors.MandatoryEmail, BError.enumErrorType.Validate)
                Return ret
            End If

            ' ';' is tried first, and ',' only when ';' gives a single part. A comma-separated
            ' list therefore splits, while a list mixing ';' and ',' keeps the commas inside its
            ' parts, and those parts fail to parse.
            Dim emailAux = email.Split(";")
            If emailAux.Length = 1 Then
                emailAux = email.Split(",")
            End If
            ' With multipleEmails False, any value that splits into two parts fails, even when one
            ' part is empty, as in 'x;'.
            If (emailAux.Length > 1) AndAlso multipleEmails = False Then
                ret.SetError(My.Resources.Errors.InvalidEmail, BError.enumErrorType.Validate)
                Return ret
            End If

            Dim contador As Integer = 0

            For i As Integer = 0 To emailAux.Length - 1
                ' Empty parts are skipped, so a trailing separator is allowed. Every other part
                ' must parse as a MailAddress, and a FormatException falls into the Catch below.
                If Not String.IsNullOrEmpty(emailAux(i)) Then
                    Dim m As New MailAddress(emailAux(i))
                    contador += 1
                End If
            Next
            ' With mandatory set, a value made only of separators, such as ';;', fails here.
            If mandatory AndAlso contador = 0 Then
                'E obrigatorio preencher
                ret.SetError(My.Resources.Errors.MandatoryEmail, BError.enumErrorType.Validate)
                Return ret
            End If
        Catch ex As Exception
            ' Any parse failure gives InvalidEmails when several addresses are allowed, and
            ' InvalidEmail otherwise.
            If multipleEmails Then
                ret.SetError(My.Resources.Errors.InvalidEmails, BError.enumErrorType.Validate)
            Else
                ret.SetError(My.Resources.Errors.InvalidEmail, BError.enumErrorType.Validate)
            End If
            Return ret
        End Try


        Return ret
    End Function

    ''' <summary>
    ''' Reads the name, email and notes of every row in the vwWNotifSuggestedContacts view; errors
    ''' are rethrown as BErrorException.
    ''' </summary>
    Public Shared Function GetSuggestedContacts(ByVal connectionString As String) As List(Of SuggestedContact)
        Dim ret As List(Of SuggestedContact)

        Try
            Dim localDs As New DataSet
            Dim sb As New Text.StringBuilder

            sb.Append("SELECT * FROM [vwWNotifSuggestedContacts] ")

            DBHelper.FillDataSet(connectionString, sb.ToString(), localDs, "vwWNotifSuggestedContacts")

            ret = (From currentRow As DataRow In localDs.Tables(0).Select().AsEnumerable Select New SuggestedContact() With {.Nome = BUtils.ACStr(currentRow("Nome")),
                                                                                                                             .Email = BUtils.ACStr(currentRow("Email")),
                                                                                                                             .Observacoes = BUtils.ACStr(currentRow("Observacoes"))}).ToList()
        Catch ex As Exception
            Throw New BErrorException(ex)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Creates the report controller by assembly and class name through Factory, passing the
    ''' connection string, the user id and the Windows controller type. A failure is logged and
    ''' returns Nothing, which ParseNotification treats as no report.
    ''' </summary>
    Private Shared Function ControladorListagens(ByVal conexao As String, ByVal utilizadorId As Integer) As Interfaces.Reporting.IReportController
        Try
            Dim r = New Factory(Of Interfaces.Reporting.IReportController)
            r.Assembly = "Lanletia.Reporting.Libraries"
            r.Class = "Lanletia.Reporting.Libraries.ReportController"
            r.Args = New Object() {conexao, utilizadorId, Interfaces.Reporting.IReportController.ControllerType.Windows}

            Return r.CreateIntance()
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try
        Return Nothing
    End Function

#End Region

#Region " Internal Classes "

    ''' <summary>
    ''' Contract for the exported notification types found through MEF. Identifier is the type key
    ''' passed to the attribute methods and Name its display text. PropertyDescriptions maps a
    ''' property name or a dictionary key to the text shown for its tag.
    ''' </summary>
    Public Interface INotificationAttributes
        Property Identifier() As String
        Property Name() As String
        Property AditionalFields() As Dictionary(Of String, Object)
        Property PropertyDescriptions As Dictionary(Of String, String)
    End Interface

    ''' <summary>
    ''' Carries the message and its recipients into SetNotification. Subject and Message hold tags
    ''' until ParseNotification fills them from ReplacementObject.
    ''' </summary>
    Public Class Notification
        Public Property Tipo As BNotif.enumTipoMensagem = BNotif.enumTipoMensagem.HTML
        Public Property Subject As String = String.Empty
        Public Property Message As String = String.Empty
        Public Property SendDate As Date = Today
        ''' <summary>
        ''' -1 tells SetNotification to use the account flagged IsDefault.
        ''' </summary>
        Public Property Account As Integer = -1
        ''' <summary>
        ''' When False, the PropertyInfo overload of ReplaceTag turns line breaks in values into
        ''' HTML breaks in the body.
        ''' </summary>
        Public Property IsHtmlMessage As Boolean = False
        Public Property ModuloId As Integer? = Nothing
        Public Property RegistoId As String = String.Empty
        Public Property Attachments As New List(Of Attachment)
        Public Property Destinataries As New List(Of Destinatary)

        ''' <summary>
        ''' Source of tag values: its scalar and dictionary properties, an optional TemplateID
        ''' property and, through INotificationDetails, its detail lists all feed ParseNotification.
        ''' </summary>
        Public Property ReplacementObject() As Object
        ''' <summary>
        ''' Set through MensagemNotificacaoModificada; when True, SetNotification sends the given
        ''' subject and body instead of re-rendering them per language.
        ''' </summary>
        Friend Property MensagemModificada As Boolean = False
        Public Property TemplateAtivo As Boolean = True

        ''' <summary>
        ''' Recipients are equal when their EmployeeId matches and they hash by it. Two recipients
        ''' added by email only, both with EmployeeId 0, therefore count as the same recipient in
        ''' sets or Distinct.
        ''' </summary>
        Public Class Destinatary
            Implements IEquatable(Of Destinatary)

            Public Property EmployeeId() As Integer
            Public Property Email As String
            Public Property Type() As enumType

            Public Overrides Function ToString() As String
                Return "ID: " & EmployeeId & "   Email: " & Email
            End Function

            Public Overrides Function GetHashCode() As Integer
                Return EmployeeId
            End Function

            Public Overrides Function Equals(obj As Object) As Boolean
                If obj Is Nothing Then
                    Return False
                End If

                Dim objAsDestinatary = TryCast(obj, Destinatary)

                If objAsDestinatary Is Nothing Then
                    Return False
                End If
                Return Equals(objAsDestinatary)
            End Function

            Public Overloads Function Equals(other As Destinatary) As Boolean Implements IEquatable(Of Destinatary).Equals
                If other Is Nothing Then
                    Return False
                End If
                Return (EmployeeId = other.EmployeeId)
            End Function

            ''' <summary>
            ''' Email is an alias of TO; both have the value 1.
            ''' </summary>
            Public Enum enumType
                [TO] = 1
                Email = [TO]
                [CC] = 2
                BCC = 3
            End Enum
        End Class

        Public Class Attachment
            Public Property Name() As String
            Public Property File() As Byte()
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Loads a template's default subject, body and active flag; an unknown id leaves the
        ''' property defaults.
        ''' </summary>
        Public Sub New(ByVal connectionString As String, ByVal templateId As Integer)
            Dim localDs As New DataSet()
            Dim parameters As Object() = Nothing

            DBHelper.LimpaParametros(parameters)
            DBHelper.AdicionaParametros(parameters, "Id", SqlDbType.Int, templateId)

            DBHelper.FillDataSet(connectionString, $"SELECT * FROM {TableName_Template} WHERE Id = @Id",
                parameters, localDs, TableName_Template)

            If localDs.Tables(0).Rows.Count > 0 Then
                Me.Subject = localDs.Tables(0).Rows(0)("Subject")
                Me.Message = localDs.Tables(0).Rows(0)("Template")
                Me.TemplateAtivo = localDs.Tables(0).Rows(0)("Active")
            End If
        End Sub

        ''' <summary>
        ''' Only sets the flag; nothing in this class clears it.
        ''' </summary>
        Public Sub MensagemNotificacaoModificada()
            If Not MensagemModificada Then
                MensagemModificada = True
            End If
        End Sub
    End Class

#Region "Template"
    ''' <summary>
    ''' A notification template whose default texts live in a special language entry. The other
    ''' entries hold per-language texts, and detail links point to sub-templates used for repeated
    ''' blocks.
    ''' </summary>
    Public Class Template
        Public Property Id As Integer
        Public Property Description As String
        Public Property QueryVariaveis As String
        Public Property ContaEnvioDefault As Nullable(Of Integer)

        ''' <summary>
        ''' Reads and writes the default language's body, so Languages must keep a language marked
        ''' Default, which the constructor adds.
        ''' </summary>
        Public Property Template As String
            Get
                Return Languages.FirstOrDefault(Function(l) l.Default).Template
            End Get
            Set(value As String)
                Languages.FirstOrDefault(Function(l) l.Default).Template = value
            End Set
        End Property

        Public Property Active As Boolean = True
        Public Property Subject As String
            Get
                Return Languages.FirstOrDefault(Function(l) l.Default).Subject
            End Get
            Set(value As String)
                Languages.FirstOrDefault(Function(l) l.Default).Subject = value
            End Set
        End Property
        Public Property Type As String = String.Empty
        ''' <summary>
        ''' ParseNotification compares Tipo with BNotif.enumTipoMensagem.Listagem to decide whether
        ''' a report from ListagemId becomes the body.
        ''' </summary>
        Public Property Tipo As Integer = 1
        Public Property ListagemId As Integer? = Nothing
        ''' <summary>
        ''' New templates start as default, so SetTemplate rejects them while another default of the
        ''' same Type exists, unless this is set to False.
        ''' </summary>
        Public Property TemplateDefault As Boolean = True
        Public Property Languages As New List(Of Language)
        Public Property Details As New List(Of Detail)
        ''' <summary>
        ''' Returns the non-default languages, which are stored as language rows; SetTemplate syncs
        ''' exactly these.
        ''' </summary>
        Public ReadOnly Property CurrentLanguages As List(Of Language)
            Get
                Return Me.Languages.Where(Function(l) Not l.Default).ToList
            End Get
        End Property

        ''' <summary>
        ''' Returns the subject of the language with exactly this code, compared with case, falling
        ''' back to the default subject. The default entry itself has the code 'Default'.
        ''' </summary>
        Public Function GetSubject(languageCode As String) As String
            Dim subject As String
            Dim language As Notifications.Template.Language = Me.Languages.FirstOrDefault(Function(l) l.LanguageCode = languageCode)
            If language IsNot Nothing Then
                subject = language.Subject
            Else
                subject = Me.Subject
            End If
            Return subject
        End Function

        ''' <summary>
        ''' Same lookup for the body; ParseNotification uses it to render detail blocks.
        ''' </summary>
        Public Function GetTemplate(languageCode As String) As String
            Dim languageTemplate As String
            Dim language As Notifications.Template.Language = Me.Languages.FirstOrDefault(Function(l) l.LanguageCode = languageCode)
            If language IsNot Nothing Then
                languageTemplate = language.Template
            Else
                languageTemplate = Me.Template
            End If
            Return languageTemplate
        End Function

        ''' <summary>
        ''' Links the given template as a detail block, taking Type and id from it; the link's
        ''' TemplateId is left at 0.
        ''' </summary>
        Public Sub AddDetail(template As Template)
            Me.Details.Add(New Template.Detail() With {
                .Type = template.Type,
                .DetailTemplateId = template.Id,
                .Template = template
            })
        End Sub

        ''' <summary>
        ''' Every Template starts with one default language, coded 'Default', which backs Template
        ''' and Subject.
        ''' </summary>
        Public Sub New()
            Languages = New List(Of Language)
            Languages.Add(New Language() With {._Default = True, .LanguageCode = "Default"})
        End Sub

        ''' <summary>
        ''' GetTemplates applies only the fields that are set.
        ''' </summary>
        Public Class Filter
            Public Property Id As Nullable(Of Integer) = Nothing
            Public Property Ids As List(Of Integer) = Nothing
            Public Property Type As String = Nothing
            Public Property Tipo As Nullable(Of Integer) = Nothing
            Public Property Activo As Nullable(Of Boolean) = Nothing
            Public Property TemplateDefault As Boolean? = Nothing
        End Class

        ''' <summary>
        ''' Type is the linked template's Type and is matched against ModeloDetalhe identifiers.
        ''' Template is Nothing when that id was already loaded on the same path.
        ''' </summary>
        Public Class Detail
            Public Property Type As String
            Public Property TemplateId As Integer
            Public Property DetailTemplateId As Integer
            Public Property Template As Template
        End Class

        Public Class Language

            ''' <summary>
            ''' Builds a default language from the template's current default subject and body.
            ''' </summary>
            Public Sub New(template As Template)
                Subject = template.Subject
                Me.Template = template.Template
                _Default = True
                LanguageCode = "Default"
                Me.TemplateId = template.Id
            End Sub

            Public Sub New()
            End Sub

            Public Property TemplateId As Integer = 0
            Public Property LanguageCode As String = String.Empty
            Public Property Subject As String = String.Empty
            Public Property Template As String = String.Empty
            Public Property UtCriacao As Integer
            Public Property DataCriacao As Date

            Public Property UtAlt As Integer
            Public Property DataAlt As Date

            Public ReadOnly Property [Default] As Boolean
                Get
                    Return _Default
                End Get
            End Property
            ''' <summary>
            ''' Friend, so only this assembly can mark a language as the default one.
            ''' </summary>
            Friend Property _Default As Boolean = False

            Public Class Filter
                Public Property TemplateId As Integer
                Public Property LanguageCode As String
            End Class

        End Class

        ''' <summary>
        ''' Builds a Template from a template row of GetTemplates' dataset and attaches its detail
        ''' links from table 1 and its languages from table 2. Each link's target is built
        ''' recursively from table 3 unless its id is already in loadedDetailTemplates. For example,
        ''' with 1 linking 2 and 2 linking 1, building 1 nests 2 and then 1 again, whose link to 2
        ''' gets a Nothing Template. Table 1 holds only links of top-level templates, so a detail
        ''' template has nested details only when it was also loaded at top level.
        ''' </summary>
        Friend Shared Function GetNewTemplate(ByVal row As DataRow, ByVal dataSet As DataSet, ByVal loadedDetailTemplates As List(Of Integer)) As Template
            Dim retorno As New Template()

            retorno.Id = row("Id")
            retorno.Description = row("Description")
            retorno.QueryVariaveis = BUtils.ACStrNullable(row("QueryVariaveis"))
            retorno.ContaEnvioDefault = BUtils.ACIntNullable(row("ContaEnvioDefault"))
            ' Sets the body of the default language that the constructor created.
            retorno.Template = CType(row("Template"), String)
            retorno.Active = row("Active")
            retorno.Subject = CType(row("Subject"), String)
            retorno.Type = CType(row("Type"), String)
            retorno.Tipo = CType(row("Tipo"), Integer)
            retorno.TemplateDefault = CType(row("Default"), Boolean)
            retorno.ListagemId = BUtils.ACIntNullable(row("ListagemId"))

            retorno.Details.AddRange(dataSet.Tables(1).Select($"TemplateId={retorno.Id}").
                                     Select(Function(currentRow)
                                                Dim detailTemplateRow As DataRow = dataSet.Tables(3).Select($"Id={CType(currentRow("DetailTemplateId"), Integer)}").FirstOrDefault
                                                Dim detailTemplate As Template = Nothing
                                                If detailTemplateRow IsNot Nothing AndAlso Not loadedDetailTemplates.Any(Function(a) a = BUtils.ACInt(currentRow("DetailTemplateId"))) Then
                                                    loadedDetailTemplates.Add(BUtils.ACInt(currentRow("DetailTemplateId")))
                                                    detailTemplate = GetNewTemplate(detailTemplateRow, dataSet, loadedDetailTemplates)
                                                End If
                                                Return New Detail() With {.TemplateId = CType(currentRow("TemplateId"), Integer),
                                                                          .DetailTemplateId = CType(currentRow("DetailTemplateId"), Integer),
                                                                          .Type = BUtils.ACStr(currentRow("Type")),
                                                                          .Template = detailTemplate}
                                            End Function).ToList)

            ' Language rows are added as non-default entries after the default one.
            retorno.Languages.AddRange((From currentRow As DataRow In dataSet.Tables(2).Select($"TemplateId={retorno.Id}")
                                  Select New Template.Language() With {.TemplateId = CType(currentRow("TemplateId"), Integer),
                                          .LanguageCode = CType(currentRow("LanguageCode"), String),
                                          .Subject = CType(currentRow("Subject"), String),
                                          .Template = CType(currentRow("Template"), String),
                                          .DataCriacao = CType(currentRow("DataCriacao"), Date),
                                          .UtCriacao = CType(currentRow("UtCriacao"), Integer),
                                          .DataAlt = CType(currentRow("DataAlt"), Date),
                                          .UtAlt = CType(currentRow("UtAlt"), Integer)}).ToList)

            Return retorno
        End Function
    End Class
    ''' <summary>
    ''' Pairs a language code with its list of recipients.
    ''' </summary>
    Public Class DestinatariosPorLingua
        Public Property Lingua As String
        Public Property Destinatario As List(Of Notification.Destinatary) = New List(Of Notification.Destinatary)
    End Class
#End Region

#Region " Account "
    ''' <summary>
    ''' SMTP settings of one sending account, as stored in the account table; a new account defaults
    ''' to port 25 and HTML.
    ''' </summary>
    Public Class Account
        Public Property ID As Integer = 0
        Public Property Descr As String = String.Empty
        Public Property SMTPFrom As String = String.Empty
        Public Property SMTPHost As String = String.Empty
        Public Property SMTPPort As Integer = 25
        Public Property SMTPUserName As String = String.Empty
        Public Property SMTPPassword As String = String.Empty
        Public Property IsDefault As Boolean = False
        Public Property EnableSSL As Boolean = False
        Public Property DefaultCCs As String = String.Empty
        Public Property DefaultBCCs As String = String.Empty
        Public Property TestAccountEmail As String = String.Empty
        Public Property EmailType As EmailTypes = EmailTypes.HTML
        Public Property ReadReceipt As Boolean = False
        Public Property Tls As Nullable(Of BNotif.TlsTypes)
        Public Property TargetName As String = String.Empty

        Public Class Filter
            Public Property ID As Nullable(Of Integer) = Nothing
            Public Property IsDefault As Nullable(Of Boolean) = Nothing
        End Class

        Enum EmailTypes
            HTML = 1
            Texto = 2
        End Enum

    End Class
#End Region

    Public Class SuggestedContact
        Public Property Email As String
        Public Property Nome As String
        Public Property Observacoes As String
    End Class
#End Region

End Class
