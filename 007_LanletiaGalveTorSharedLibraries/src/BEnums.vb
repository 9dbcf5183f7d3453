''' <summary>
''' Holds two enums: user modes Normal, Intermedio and Supervisor, and nine zero-based menu
''' ordinals.
''' </summary>
Public Class BEnums

    Public Enum enumModoUt
        Normal = 0
        Intermedio = 1
        Supervisor = 2
    End Enum

    Public Enum enumMenus
        ModuloID = 0
        Descr = 1
        Nivel = 2
        ParEntrada = 3
        EntradaID = 4
        InicioGrupo = 5
        Imagem = 6
        NomeModulo = 7
        Publico = 8
    End Enum

End Class
