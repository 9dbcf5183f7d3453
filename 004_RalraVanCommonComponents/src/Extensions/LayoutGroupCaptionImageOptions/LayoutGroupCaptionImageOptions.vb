' Picks a layout group's caption image from the current enumModo value. Consultar gets the find
' icon, Alterar gets edit and Novo gets new. The image is set on the passed options object itself,
' and nothing is returned.
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.Shared.Libraries.EnumeradosBase
Imports DevExpress.XtraLayout

Namespace Extensions.LayoutGroupCaptionImageOptions
    Public Module LayoutGroupCaptionImageOptions

        Public Sub GetIconeModo(grupoIdentificacaoOpcoesImagem As DevExpress.XtraLayout.LayoutGroupCaptionImageOptions,
                                modoAtual As enumModo)
            If modoAtual.Equals(enumModo.Consultar) Then
                grupoIdentificacaoOpcoesImagem.Image = UtilidadesImagem.GetDevExpressIcone("find")

            ElseIf modoAtual.Equals(enumModo.Alterar) Then
                grupoIdentificacaoOpcoesImagem.Image = UtilidadesImagem.GetDevExpressIcone("edit")

            ElseIf modoAtual.Equals(enumModo.Novo) Then
                grupoIdentificacaoOpcoesImagem.Image = UtilidadesImagem.GetDevExpressIcone("new")

            Else
                grupoIdentificacaoOpcoesImagem.Image = UtilidadesImagem.GetDevExpressIcone("find")
            End If
        End Sub
    End Module
End Namespace
