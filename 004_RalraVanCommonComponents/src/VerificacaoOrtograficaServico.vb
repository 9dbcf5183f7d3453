' Configures a DevExpress SpellChecker to check text as the user types in every control inside a
' parent container. It uses Hunspell dictionaries unpacked from embedded resources into the temp
' folder, plus a custom word list read from a database table. IniciaVerificacaoOrtografica wires
' everything up. Words the user adds are written back to the same table through the WordAdded
' handler, so the next setup includes them. DisposeVerificacaoOrtografica detaches the handlers
' and dictionaries. The options form is trimmed so the custom-dictionary editing group is hidden.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports Microsoft.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpellChecker

Public Class VerificacaoOrtograficaServico

    ''' <summary>
    ''' Nothing happens unless both arguments and the authenticated profile exist, because the
    ''' custom dictionary is built from the profile's connection string.
    ''' </summary>
    Public Shared Sub IniciaVerificacaoOrtografica(ByVal spellChecker As SpellChecker, ByVal parent As Control)
        If spellChecker IsNot Nothing AndAlso parent IsNot Nothing AndAlso
           AuthenticationController.Instance IsNot Nothing AndAlso AuthenticationController.Instance.Profile IsNot Nothing Then

            ' Each pair holds the resource and file name stem, which uses an underscore, and the
            ' CultureInfo name, which uses a hyphen.
            Dim idiomas As New List(Of (codigo As String, cultura As String)) From {
                ("pt_PT", "pt-PT"),
                ("ca_ES", "ca-ES"),
                ("en_GB", "en-GB"),
                ("en_US", "en-US"),
                ("es_ES", "es-ES"),
                ("pt_BR", "pt-BR")
            }

            ' Clearing first means a repeated setup call on the same checker replaces its
            ' dictionaries instead of piling up duplicates.
            spellChecker.Dictionaries.Clear()

            For Each idioma In idiomas
                ' For example, resource "RalraVan.CommonComponents.pt_PT.dic" is extracted to
                ' "pt_PT.dic" in the temp folder.
                Dim dicPath As String = ExtraiRecursoParaTemp($"RalraVan.CommonComponents.{idioma.codigo}.dic", $"{idioma.codigo}.dic")
                Dim affPath As String = ExtraiRecursoParaTemp($"RalraVan.CommonComponents.{idioma.codigo}.aff", $"{idioma.codigo}.aff")

                ' A language whose .dic or .aff resource could not be extracted is skipped, and
                ' the other languages still load.
                If Not String.IsNullOrEmpty(dicPath) AndAlso Not String.IsNullOrEmpty(affPath) Then
                    Dim dict As New HunspellDictionary() With {
                    .DictionaryPath = dicPath,
                    .GrammarPath = affPath,
                    .Culture = New CultureInfo(idioma.cultura)
                }
                    spellChecker.Dictionaries.Add(dict)
                End If
            Next
            ' Removing before adding keeps exactly one attachment of the handler when setup runs
            ' more than once on the same checker.
            RemoveHandler spellChecker.UnhandledException, AddressOf SpellChecker_UnhandledException
            AddHandler spellChecker.UnhandledException, AddressOf SpellChecker_UnhandledException

            ' The custom word file is regenerated from the database on every setup call, so it
            ' reflects the table contents at that moment.
            Dim caminhoDicionario As String = GeraDicionarioCustomizadoTemp(AuthenticationController.Instance.Profile.Database.ConnectionString)
            Dim dicCustomizado As New SpellCheckerCustomDictionary() With {
                .DictionaryPath = caminhoDicionario,
                .Culture = CultureInfo.InvariantCulture
            }

            spellChecker.Dictionaries.Add(dicCustomizado)
            spellChecker.LoadOnDemand = True
            spellChecker.Culture = CultureInfo.CurrentCulture
            spellChecker.SpellCheckMode = SpellCheckMode.AsYouType

            ' The checker is bound to the parent container, so controls inside it are checked
            ' as-you-type.
            spellChecker.ParentContainer = parent
            spellChecker.CheckAsYouTypeOptions.CheckControlsInParentContainer = True

            RemoveHandler spellChecker.WordAdded, AddressOf SpellChecker_WordAdded
            RemoveHandler spellChecker.OptionsFormShowing, AddressOf SpellChecker_OptionsFormShowing
            AddHandler spellChecker.WordAdded, AddressOf SpellChecker_WordAdded
            AddHandler spellChecker.OptionsFormShowing, AddressOf SpellChecker_OptionsFormShowing
        End If
    End Sub

    ''' <summary>
    ''' Hides the custom-dictionary group and closes the gap it leaves. The following group moves up
    ''' to the hidden group's position, and the tab control and form each shrink by that group's
    ''' height. Each searched name must match a control on the form, because the first Find result
    ''' is indexed directly.
    ''' </summary>
    Private Shared Sub SpellChecker_OptionsFormShowing(ByVal sender As Object, ByVal e As FormShowingEventArgs)
        Dim form As Object = sender.FormsManager.OptionsForm

        Dim dicionario As GroupControl = TryCast(form.Controls.Find("grpEditCustomDic", True)(0), GroupControl)
        dicionario.Visible = False

        form.Controls.Find("grpInternationDocs", True)(0).Top = dicionario.Top
        form.Controls.Find("xtraTabControl1", True)(0).Height -= dicionario.Height
        form.Height -= dicionario.Height
    End Sub

    ''' <summary>
    ''' Writes one word per line in UTF-8 to a fixed file name in the temp folder and returns its
    ''' path.
    ''' </summary>
    Private Shared Function GeraDicionarioCustomizadoTemp(ByVal conexao As String) As String
        Dim caminho As String = Path.Combine(Path.GetTempPath(), "DicionarioCostumizado.dic")

        ' Deleting first, together with append set to False, guarantees no words remain from an
        ' earlier run.
        If File.Exists(caminho) Then File.Delete(caminho)

        Using conn As New SqlConnection(conexao)
            conn.Open()
            Using cmd As New SqlCommand("SELECT Palavra FROM AMS_DicionarioPalavras", conn)
                Using reader = cmd.ExecuteReader()
                    Using writer As New StreamWriter(caminho, False, Text.Encoding.UTF8)
                        While reader.Read()
                            writer.WriteLine(reader.GetString(0))
                        End While
                    End Using
                End Using
            End Using
        End Using

        Return caminho
    End Function

    ''' <summary>
    ''' Persists each word the user adds, so it appears in the custom file the next time setup runs.
    ''' </summary>
    Private Shared Sub SpellChecker_WordAdded(ByVal sender As Object, ByVal e As WordAddedEventArgs)
        AdicionaPalavraCustomizada(AuthenticationController.Instance.Profile.Database.ConnectionString, e.Word)
    End Sub

    Private Shared Sub AdicionaPalavraCustomizada(ByVal conexao As String, ByVal palavra As String)
        ' Blank or whitespace-only words are ignored.
        If Not String.IsNullOrWhiteSpace(palavra) Then
            Using conn As New SqlConnection(conexao)
                conn.Open()
                ' The existence check means adding the same word twice still leaves a single row.
                Using cmd As New SqlCommand("IF NOT EXISTS (SELECT 1 FROM AMS_DicionarioPalavras WHERE Palavra = @Palavra) INSERT INTO AMS_DicionarioPalavras (Palavra) VALUES (@Palavra)", conn)
                    cmd.Parameters.AddWithValue("@Palavra", palavra)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Exceptions raised inside the spell checker are logged rather than propagated.
    ''' </summary>
    Private Shared Sub SpellChecker_UnhandledException(ByVal sender As Object, ByVal e As SpellCheckerUnhandledExceptionEventArgs)
        Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(e.Exception)
    End Sub

    ''' <summary>
    ''' Reverses the setup: detaches the three handlers, clears the dictionaries and unbinds the
    ''' container. A Nothing checker is ignored.
    ''' </summary>
    Public Shared Sub DisposeVerificacaoOrtografica(ByVal spellChecker As SpellChecker)
        If spellChecker IsNot Nothing Then
            RemoveHandler spellChecker.UnhandledException, AddressOf SpellChecker_UnhandledException
            RemoveHandler spellChecker.WordAdded, AddressOf SpellChecker_WordAdded
            RemoveHandler spellChecker.OptionsFormShowing, AddressOf SpellChecker_OptionsFormShowing

            spellChecker.Dictionaries?.Clear()
            spellChecker.ParentContainer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns the temp-folder path for the file. The resource is copied only if that file does not
    ''' already exist, so an existing file is reused unchanged. When the resource is missing, the
    ''' function logs it and returns an empty string, which the caller uses to skip that language.
    ''' </summary>
    Private Shared Function ExtraiRecursoParaTemp(ByVal nomeRecurso As String, ByVal nomeFicheiro As String) As String
        Dim caminhoTemp As String = Path.Combine(Path.GetTempPath(), nomeFicheiro)

        If Not File.Exists(caminhoTemp) Then
            Using streamRecurso As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(nomeRecurso)
                If streamRecurso Is Nothing Then
                    Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError($"Recurso '{nomeRecurso}' não encontrado.")
                    Return String.Empty
                End If

                Using fileStream As FileStream = File.Create(caminhoTemp)
                    streamRecurso.CopyTo(fileStream)
                End Using
            End Using
        End If

        Return caminhoTemp
    End Function

End Class
