' Holds scan settings per user, module, machine and scanner: colour, DPI and zoom.
Namespace Interfaces

    Public Interface IScannerDefinicoes

        Property Id As Integer
        Property UtilizadorId As Integer
        Property ModuloId As Integer
        Property MaquinaId As String
        Property ScannerNome As String
        Property Cor As Integer
        Property DPI As Integer
        Property Zoom As Integer

        ''' <summary>
        ''' Maps each setting to a fixed numeric WIA property identifier.
        ''' </summary>
        Enum PropriedadesWIA
            DPIHorizontal = 6147
            DPIVertical = 6148
            Cor = 6146
            LarguraPagina = 6151
            AlturaPagina = 6152
        End Enum

    End Interface

End Namespace
