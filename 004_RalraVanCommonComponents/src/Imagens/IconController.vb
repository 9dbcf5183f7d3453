Namespace Global.Lanletia.QuavaTia.Imagens

    ''' <summary>
    ''' Icons of modules (by id or name) and of codes such as a language's flag: a png file of that name in the
    ''' Icons folder beside the assembly, otherwise a blank placeholder of the size asked.
    ''' </summary>
    Public Class IconController

        Public Enum enumIconSize
            Small16 = 0
            Medium = 1
        End Enum

        Private Shared ReadOnly _instance As New Lazy(Of IconController)(Function() New IconController())

        Public Shared ReadOnly Property Instance As IconController
            Get
                Return _instance.Value
            End Get
        End Property

        Private Shared Function Lado(tamanho As enumIconSize) As Integer
            Return If(tamanho = enumIconSize.Medium, 32, 16)
        End Function

        Public Function GetIcon(codigo As Object, Optional tamanho As enumIconSize = enumIconSize.Small16) As Image
            Return UtilidadesImagem.ProcuraIcone(CStr(codigo), Lado(tamanho))
        End Function

        Public Function GetIcon(nome As String, tipo As DevExpress.Utils.Design.ImageType, tamanho As enumIconSize) As Image
            Return UtilidadesImagem.ProcuraIcone(nome, Math.Max(UtilidadesImagem.Lado(tipo.ToString()), Lado(tamanho)))
        End Function

        Public Function GetIconByModuleId(moduloId As Integer, Optional tamanho As enumIconSize = enumIconSize.Small16) As Image
            Return UtilidadesImagem.ProcuraIcone(CStr(moduloId), Lado(tamanho))
        End Function

        Public Function GetIconByModuleName(nomeModulo As String, Optional tamanho As enumIconSize = enumIconSize.Small16) As Image
            Return UtilidadesImagem.ProcuraIcone(nomeModulo, Lado(tamanho))
        End Function

    End Class

End Namespace
