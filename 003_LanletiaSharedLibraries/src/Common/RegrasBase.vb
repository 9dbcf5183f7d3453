' Runs the business logic behind a record-editing screen. ExecutaOperacao sends each operation to
' an overridable Executa method. Those methods call data hooks that derived classes override, then
' update the shared state ModoAtual, PosicaoAtual, RegistoAtual and Registos. Searches and deletes
' reuse a stored filter, which is set by the constructor and by the AtualizaFiltroPesquisa
' overloads; one overload sets a single field through reflection. Background loads go through
' ExecutaAssincrono, which keeps the ACarregar counter and raises PropriedadeAlterada when a load
' finishes.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries.Common
Imports Lanletia.Shared.Libraries.Interfaces
Imports System.Reflection
Imports System.ComponentModel

Namespace Common
    Public Class RegrasBase(Of T As IUpdatable, FT As IFiltro, TipoChave)
        Implements IRegrasBase(Of T, FT, TipoChave)

#Region "Propriedades"
        Public Sub New(conexao As String, utilizadorId As Integer, colabId As Integer, entradaId As Integer, moduloId As Integer, filtroPesquisaInicial As FT)
            Me.Conexao = conexao
            Me.UtilizadorId = utilizadorId
            ' ColabId and ModuloId are read-only, so their backing fields are written here and
            ' nowhere else in the class.
            _ColabId = colabId
            Me.EntradaId = entradaId
            _ModuloId = moduloId
            Me.FiltroPesquisa = filtroPesquisaInicial
        End Sub

        Public Property Conexao() As String
        Public Property UtilizadorId As Integer
        Protected ReadOnly Property ColabId As Integer
        Public Property EntradaId As Integer
        Protected ReadOnly Property ModuloId As Integer
        ''' <summary>
        ''' Nulo with position -1 is the "nothing loaded" state that the search, delete and
        ''' navigation paths return to when no record is found.
        ''' </summary>
        Public Property ModoAtual As enumModo = enumModo.Nulo
        Public Property PosicaoAtual As Integer = -1

        Private Property FiltroPesquisa As FT

        Public Property RegistoAtual As T
        Public Property Registos As New List(Of T)

#End Region

#Region "Actions Operações"
        Protected Overridable Function ExecutaPesquisaRapida(chave As TipoChave) As BError

            Dim retorno As New BError

            ' Looks up one record by key through the derived class's loader, regardless of the
            ' current search.
            RegistoAtual = CarregaRegistoAtual(chave)

            If Not (RegistoAtual Is Nothing) Then
                ' A list that is already loaded is left as it is, so the found record becomes
                ' current at position 0 without being added to that list.
                If (Me.Registos Is Nothing) OrElse (Me.Registos.Count = 0) Then
                    Me.Registos = New List(Of T) From {RegistoAtual}
                End If
                ModoAtual = enumModo.Consultar
                PosicaoAtual = 0
            Else
                retorno.SetError("Registo não encontrado.", BError.enumErrorType.Warning)
                ModoAtual = enumModo.Nulo
                RegistoAtual = Nothing
                PosicaoAtual = -1
                Registos = New List(Of T)
            End If

            Return retorno

        End Function

        Protected Overridable Function ExecutaPesquisa(filtro As FT) As BError

            Dim retorno As New BError
            Me.FiltroPesquisa = filtro

            ' The filter passed in replaces the stored one, so later Pesquisar and Apagar
            ' operations reuse it.
            Me.Registos = CarregaRegistos(Me.FiltroPesquisa)

            If Registos.Count > 0 Then
                ModoAtual = enumModo.Consultar
                Me.RegistoAtual = Registos.Item(0)
                PosicaoAtual = 0
            Else
                retorno.SetError("Não foram encontrados registos.", BError.enumErrorType.Warning)
                ModoAtual = enumModo.Nulo
                Me.RegistoAtual = Nothing
                PosicaoAtual = -1
            End If

            Return retorno

        End Function

        Protected Overridable Function ExecutaGravar() As BError

            Dim retorno As BError = GravaRegisto()

            If retorno.HasNoErrors Then
                ModoAtual = enumModo.Consultar
                ' After a successful save the record is reloaded through AtualizaRegistoAtual, so
                ' the screen shows the stored version rather than the edited object.
                RegistoAtual = AtualizaRegistoAtual()
            End If

            Return retorno

        End Function

        Protected Overridable Sub ExecutaCancelar()

            ' Only an edit of an existing record can fall back to Consultar with a reload; a
            ' cancelled Novo or Duplicar has nothing to go back to, so the state is cleared.
            If ModoAtual = enumModo.Alterar Then
                ModoAtual = enumModo.Consultar
                RegistoAtual = AtualizaRegistoAtual()
            Else
                ModoAtual = enumModo.Nulo
                RegistoAtual = Nothing
            End If

        End Sub

        Protected Overridable Function ExecutaApagar(filtro As FT) As BError

            Dim retorno As New BError

            If Me.PermiteEliminar Then

                retorno = ApagaRegisto()
                If retorno.HasNoErrors Then
                    Me.FiltroPesquisa = filtro

                    ' The list is reloaded after the delete so that the index now points at the
                    ' next record. Example: deleting position 1 of 3 leaves 2 records, and 2 > 1
                    ' keeps index 1. Deleting position 2 of 3 leaves 2 records, and 2 > 2 fails,
                    ' so navigation goes to the first record.
                    Me.Registos = CarregaRegistos(Me.FiltroPesquisa)
                    If Me.Registos.Count > PosicaoAtual Then
                        ModoAtual = enumModo.Consultar
                        MudaPosicao(EnumPosicao.Absoluta, PosicaoAtual)
                    ElseIf Me.Registos.Count > 0 Then
                        ModoAtual = enumModo.Consultar
                        MudaPosicao(EnumPosicao.Primeiro, 0)
                    Else
                        ModoAtual = enumModo.Nulo
                        RegistoAtual = Nothing
                    End If

                End If
            End If

            Return retorno

        End Function

        Protected Overridable Function ExecutaAnular(chave As TipoChave) As BError

            Dim retorno As New BError

            If Me.PermiteAnular Then

                retorno = AnulaRegisto(chave)
                If retorno.HasNoErrors Then

                    ' The record is reloaded after the annulment so that its state flags reflect
                    ' the change.
                    RegistoAtual = CarregaRegistoAtual(chave)

                End If
            End If

            Return retorno

        End Function

        Protected Overridable Sub ExecutaAlterar(chave As TipoChave)
            ' The record must be loaded before PermiteAlterar is read, because that check uses the
            ' AllowUpdate flag of the current record.
            RegistoAtual = CarregaRegistoAtual(chave)

            If PermiteAlterar Then
                ModoAtual = enumModo.Alterar
            End If
        End Sub

        Protected Overridable Sub ExecutaDuplicar(chave As TipoChave)

            ' The existing record is loaded and the mode becomes Novo, so the copy is handled as a
            ' new record. PermiteNovo is True unless a derived class overrides it.
            RegistoAtual = CarregaRegistoAtual(chave)

            If PermiteNovo Then
                ModoAtual = enumModo.Novo
            End If

        End Sub

        Protected Overridable Sub ExecutaNovo()

            If PermiteNovo Then
                RegistoAtual = NovoRegisto()
                ' The new record is not added to Registos, even though the position is set to 0.
                PosicaoAtual = 0
                ModoAtual = enumModo.Novo
            End If

        End Sub
#End Region

#Region "Permissoes"

        Protected Overridable ReadOnly Property PermiteNovo As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable ReadOnly Property PermiteAlterar As Boolean
            Get
                If Not (Me.RegistoAtual Is Nothing) Then
                    Return RegistoAtual.AllowUpdate
                Else
                    Return False
                End If
            End Get
        End Property

        Protected Overridable ReadOnly Property PermiteEliminar As Boolean
            Get
                If Not (Me.RegistoAtual Is Nothing) Then
                    Return RegistoAtual.AllowRemove
                Else
                    Return False
                End If
            End Get
        End Property

        Protected Overridable ReadOnly Property PermiteAnular As Boolean
            Get
                If Not (Me.RegistoAtual Is Nothing) Then
                    ' Annulment is gated by the same AllowRemove flag as deletion.
                    Return RegistoAtual.AllowRemove
                Else
                    Return False
                End If
            End Get
        End Property

#End Region

#Region "Metodos Abstratos"

        ''' <summary>
        ''' The data hooks below throw NotImplementedException. A derived class must override every
        ''' hook that its reachable operations call.
        ''' </summary>
        Protected Overridable Function GravaRegisto() As BError
            Throw New NotImplementedException
        End Function

        Protected Overridable Function AnulaRegisto(chave As TipoChave) As BError
            Throw New NotImplementedException
        End Function

        Protected Overridable Function ApagaRegisto() As BError
            Throw New NotImplementedException
        End Function

        Protected Overridable Function CarregaRegistoAtual(chave As TipoChave) As T
            Throw New NotImplementedException
        End Function

        Protected Overridable Function AtualizaRegistoAtual() As T
            Throw New NotImplementedException
        End Function

        Protected Overridable Function CarregaRegistos(filtro As FT) As List(Of T)
            Throw New NotImplementedException
        End Function

        Protected Overridable Function NovoRegisto() As T Implements IRegrasBase(Of T, FT, TipoChave).NovoRegisto
            Throw New NotImplementedException
        End Function

#End Region

        Public Overridable Sub CarregaListas() Implements IRegrasBase(Of T, FT, TipoChave).CarregaListas

        End Sub

        Public Function ExecutaOperacao(tipoOperacao As EnumOperacao, chave As TipoChave) As BError Implements IRegrasBase(Of T, FT, TipoChave).ExecutaOperacao

            Dim retorno As New BError

            Select Case tipoOperacao
                Case EnumOperacao.Novo
                    ExecutaNovo()
                Case EnumOperacao.Alterar
                    ExecutaAlterar(chave)
                Case EnumOperacao.Anular
                    retorno = ExecutaAnular(chave)
                Case EnumOperacao.Apagar
                    ' Apagar and Pesquisar ignore the key and use the stored filter.
                    retorno = ExecutaApagar(Me.FiltroPesquisa)
                Case EnumOperacao.Cancelar
                    ExecutaCancelar()
                Case EnumOperacao.Duplicar
                    ExecutaDuplicar(chave)
                Case EnumOperacao.Gravar
                    retorno = ExecutaGravar()
                Case EnumOperacao.Pesquisar
                    retorno = ExecutaPesquisa(Me.FiltroPesquisa)
                Case EnumOperacao.PesquisaRapida
                    retorno = ExecutaPesquisaRapida(chave)
                ' Imprimir and the three Ver operations do nothing here and return an empty
                ' BError.
                Case EnumOperacao.Imprimir

                Case EnumOperacao.VerAntes

                Case EnumOperacao.VerGrelha

                Case EnumOperacao.VerDepois

            End Select

            Return retorno

        End Function

        Public Function MudaPosicao(posicao As EnumPosicao, Optional posicaoAbsoluta As Integer = 0) As Boolean Implements IRegrasBase(Of T, FT, TipoChave).MudaPosicao

            Dim countReg As Integer = Me.Registos.Count
            ' With an empty list the method returns False and skips AtualizaRegistoAtual.
            If countReg = 0 Then
                PosicaoAtual = -1
                RegistoAtual = Nothing
                Return False
            End If

            Select Case posicao
                Case EnumPosicao.Primeiro
                    PosicaoAtual = 0
                    RegistoAtual = Me.Registos.Item(PosicaoAtual)
                Case EnumPosicao.Anterior
                    If PosicaoAtual > 0 Then
                        PosicaoAtual = PosicaoAtual - 1
                        RegistoAtual = Me.Registos.Item(PosicaoAtual)
                    End If
                Case EnumPosicao.Seguinte
                    ' At the end of the list the position stays on the last record. Example: with
                    ' 3 records at position 2, 3 > 3 fails, so the position stays at 2.
                    If countReg > PosicaoAtual + 1 Then
                        PosicaoAtual = PosicaoAtual + 1
                    Else
                        PosicaoAtual = Me.Registos.Count - 1
                    End If
                    RegistoAtual = Me.Registos.Item(PosicaoAtual)
                Case EnumPosicao.Ultimo
                    PosicaoAtual = Me.Registos.Count - 1
                    RegistoAtual = Me.Registos.Item(PosicaoAtual)
                Case EnumPosicao.Absoluta
                    If Me.Registos.Count > 0 Then
                        ' Positions past the end are clamped. Example: position 5 with 3 records
                        ' becomes 2.
                        If Me.Registos.Count > posicaoAbsoluta Then
                            PosicaoAtual = posicaoAbsoluta
                        Else
                            PosicaoAtual = Me.Registos.Count - 1
                        End If
                        RegistoAtual = Me.Registos.Item(PosicaoAtual)
                    End If
            End Select

            ' Each navigation that succeeds replaces the list item with the derived class's
            ' refreshed copy of the record.
            RegistoAtual = AtualizaRegistoAtual()

            Return True

        End Function


        Protected Property ACarregar As Boolean
            Get
                ' This is a counter rather than a flag, so overlapping loads keep it True until
                ' each one ends. Example: two tasks raise it to 2, and after one finishes it is 1,
                ' still True.
                Return _ACarregar > 0
            End Get
            Set(value As Boolean)
                If value Then
                    System.Threading.Interlocked.Increment(_ACarregar)
                Else
                    System.Threading.Interlocked.Decrement(_ACarregar)
                End If
                ' The event is raised on whichever thread set the value, which can be a background
                ' task.
                NotificaPropriedadeAlterada("ACarregar")
            End Set
        End Property

        Private _ACarregar As Integer

        Public Event PropriedadeAlterada As PropertyChangedEventHandler


        Public Sub NotificaPropriedadeAlterada(info As String) Implements IRegrasBase(Of T, FT, TipoChave).NotificaPropriedadeAlterada

            RaiseEvent PropriedadeAlterada(Me, New PropertyChangedEventArgs(info))


        End Sub

        Private Tarefas As New Dictionary(Of String, Action)
        Protected Sub ExecutaAssincrono(nomePropriedade As String, acao As Action)
            Dim tk As New Task(Sub()
                                   Try
                                       ACarregar = True
                                       acao.Invoke()
                                       NotificaPropriedadeAlterada(nomePropriedade)
                                   Catch ex As Exception
                                       BError.LogSystemError(ex)
                                       Throw ex
                                   Finally
                                       ACarregar = False
                                   End Try
                               End Sub)
            ' The action is kept under its property name so that AtualizaPropriedade can run it
            ' again. Registering the same name twice makes Dictionary.Add throw before the task
            ' starts.
            Tarefas.Add(nomePropriedade, acao)
            tk.Start()
        End Sub

        Protected Sub AtualizaPropriedade(nomePropriedade As String)

            Dim tk As New Task(Sub()
                                   Try
                                       ACarregar = True
                                       ' An unknown name throws KeyNotFoundException inside the
                                       ' task. It is logged there and does not reach the caller of
                                       ' this method.
                                       Tarefas(nomePropriedade).Invoke()
                                       NotificaPropriedadeAlterada(nomePropriedade)
                                   Catch ex As Exception
                                       BError.LogSystemError(ex)
                                       Throw ex
                                   Finally
                                       ACarregar = False
                                   End Try
                               End Sub)
            tk.Start()

        End Sub

        Private Sub AtualizaFiltroPesquisa(filtroPesquisa As FT) Implements IRegrasBase(Of T, FT, TipoChave).AtualizaFiltroPesquisa
            Me.FiltroPesquisa = filtroPesquisa
        End Sub

        Private Sub AtualizaFiltroPesquisa(nomeCampoFiltro As String, valor As Object) Implements IRegrasBase(Of T, FT, TipoChave).AtualizaFiltroPesquisa

            ' The filter must be non-null here. A field name that does not match a property of the
            ' filter is ignored silently.
            Dim prop As PropertyInfo = Me.FiltroPesquisa.GetType.GetProperty(nomeCampoFiltro)
            If Not (prop Is Nothing) Then
                If valor Is Nothing Then
                    prop.SetValue(Me.FiltroPesquisa, Nothing, Nothing)
                    Exit Sub
                Else
                    prop.SetValue(FiltroPesquisa, ConverterValorParaUmTipo(valor, prop.PropertyType), Nothing)
                End If
            End If

        End Sub

        Private Shared Function ConverterValorParaUmTipo(ByVal valor As Object, ByVal tipo As Type) As Object
            'controlo de valores nullable
            If tipo.IsGenericType AndAlso tipo.GetGenericTypeDefinition().Equals(GetType(Nullable(Of))) Then
                ' For nullable targets, Nothing or an empty string clears the value; any other
                ' value is converted to the underlying type. Example: "5" for Integer? becomes
                ' Integer 5.
                If valor Is Nothing OrElse valor.ToString().Equals(String.Empty) Then
                    Return Nothing
                Else
                    tipo = Nullable.GetUnderlyingType(tipo)
                End If
            End If
            'controlo de listas onde a unica diferença é a nulidade dos objetos da lista
            If ObjetoEUmaLista(valor) Then
                ' Handles lists that differ only in element nullability. A new instance of the
                ' target list type is created, and the items are copied into it one by one, which
                ' requires a parameterless constructor.
                Dim lista As IList = Activator.CreateInstance(tipo)
                For Each objeto As Object In (TryCast(valor, IEnumerable))
                    lista.Add(objeto)
                Next
                Return lista
            End If
            If tipo.IsEnum Then
                If valor.GetType = tipo Then
                    Return valor
                End If
                ' Enum.Parse accepts both member names and numeric strings.
                Return [Enum].Parse(tipo, valor.ToString())
            End If
            ' The fallback needs an IConvertible value and uses the current culture.
            Return Global.System.Convert.ChangeType(valor, tipo)
        End Function

        Private Shared Function ObjetoEUmaLista(ByVal objeto As Object) As Boolean

            If objeto Is Nothing Then
                Return False
            Else
                ' Arrays implement IList but are not generic types, so they fall through to
                ' Convert.ChangeType.
                Return TypeOf objeto Is IList AndAlso objeto.[GetType].IsGenericType
            End If

        End Function
    End Class
End Namespace
