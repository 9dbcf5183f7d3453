' Describes a report definition: its identity and codes, the report file as bytes, the data-source
' kind and report engine type, expiry and review settings, and print, preview and reprint flags.
' Read-only collections expose its queries, relations, versions and permissions through the
' IConsulta, IRelacao, IVersao and IPermissao contracts.
Imports System.Collections.Generic

Namespace Interfaces.Reporting
    Public Interface IListagem

        Enum DataSourceType
            ByObject
            ByConnection
        End Enum

        ''' <summary>
        ''' Explicit values keep each member's integer fixed even if members are reordered, and
        ''' NotDefined is 0, the default value of an unset field of this enum.
        ''' </summary>
        Enum ReportType
            NotDefined = 0
            Crystal = 1
            DevExpress = 2
            Word = 3
            Excel = 4
            WordXML = 5
        End Enum

        Enum enumTipoPreVisualizacao
            PDF
            Aplicacao
        End Enum

        Property [Caduc]() As Boolean?
        Property Codigo() As String
        ReadOnly Property Consultas() As IEnumerable(Of IConsulta)
        Property DataCaduc() As Date?
        Property Descr() As String
        Property DiasProxRev() As Int32?
        Property DirEspecific() As String
        Property Ficheiro() As String
        ReadOnly Property HasReport() As Boolean
        Property Id() As Int32
        Property ListDefault() As Boolean
        Property [ModuloId]() As Integer
        Property NomeModulo() As String
        ReadOnly Property OriginalId() As Integer
        Property ParControlo() As String
        Property ParEntrada() As String
        Property Regra() As Integer?
        ReadOnly Property Relacoes() As IEnumerable(Of IRelacao)
        ReadOnly Property Versoes() As IEnumerable(Of IVersao)
        ReadOnly Property Permissoes() As IEnumerable(Of IPermissao)
        Property Report() As Byte()
        Property TipoDados() As DataSourceType
        Property UsaDirEmpresa() As Boolean
        Property Versao() As Decimal?
        Property Ativo() As Boolean
        Property Traduzir() As Boolean
        ReadOnly Property AtivoCliente() As Boolean
        Property TipoListagem() As ReportType
        Property Extensao() As String
        Property ParaImpressao() As Boolean
        Property PodePrevisualizar() As Boolean
        Property PodeImprimir() As Boolean
        Property PedeMotivoAoReimprimir() As Boolean
        Property PodeReimprimir() As Boolean
        Property SQLTimeout() As Int32?

        ''' <summary>
        ''' Unlike the nullable SQLTimeout, this read-only value is a plain Int32, so implementers
        ''' must always resolve a concrete timeout.
        ''' </summary>
        ReadOnly Property TimeoutAUtilizar() As Int32
        Property TipoPreVisualizacao() As enumTipoPreVisualizacao

        Sub CleanReport(connectionString As String, userId As Integer)
    End Interface
End Namespace
