Namespace Interfaces.Reporting
    ''' <summary>
    ''' Mantém informação relativa a parametros tanto do Report exterior como de subreports
    ''' </summary>
    Public Interface IReportBaseVariables
        ''' <summary>
        ''' Cultura de conversão do report
        ''' </summary>
        Property Culture() As String
        ''' <summary>
        ''' Copy number and print flags are nullable; implementers must accept Nothing for each, for
        ''' outer reports and subreports alike.
        ''' </summary>
        Property CurrentCopyNumber() As Int32?
        Property PrintOriginal() As Boolean?
        Property PrintSecondVersion() As Boolean?
        ''' <summary>
        ''' User
        ''' </summary>
        Property UserId() As Int32?
        ''' <summary>
        ''' ID listagem
        ''' </summary>
        Property ListagemId() As Int32?
    End Interface
End Namespace
