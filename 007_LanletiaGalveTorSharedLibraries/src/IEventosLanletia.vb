''' <summary>
''' Defines an event record: an ID, an active flag, a title with HTML and plain-text bodies, an
''' image as raw bytes, up to three link and description pairs, an optional date window whose two
''' ends may each be null, and an integer event type.
''' </summary>
Public Interface IEventosLanletia
    Property ID() As Integer
    Property Ativo() As Boolean
    Property Titulo() As String
    Property CorpoHTML() As String
    Property CorpoTXT() As String
    Property Imagem() As Byte()
    Property DescrLink1() As String
    Property DescrLink2() As String
    Property DescrLink3() As String
    Property Link1() As String
    Property Link2() As String
    Property Link3() As String
    Property DataInicial() As Date?
    Property DataFinal() As Date?
    Property TipoEvento() As Integer
End Interface

''' <summary>
''' IEventosLanletiaHistoricoInteracoes ocorridos pelos utilizadores a partir do painel de administrador
''' </summary>
Public Interface IEventosLanletiaHistoricoInteracoes
    ''' <summary>
    ''' IDEvento ties each interaction entry to an event's ID, and NaoMostrarNovamente is a plain
    ''' Boolean per entry.
    ''' </summary>
    Property IDEvento() As Integer
    Property IDUtilizador() As Integer
    Property CodClienteLanletia() As String
    Property IPUser() As String
    Property BaseDados() As String
    Property NomeUtilizador() As String
    Property EmailUtilizador() As String
    Property OperacaoEfetuada() As String
    Property NaoMostrarNovamente() As Boolean
    Property Data() As DateTime
End Interface
