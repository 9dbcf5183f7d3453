Imports System.IO
Imports System.Reflection

Namespace Global.Lanletia.QuavaTia.Imagens

    ''' <summary>
    ''' Icons by name: a png file of that name in the Icons folder beside the assembly, otherwise a blank
    ''' placeholder of the size asked (the vendor's icon gallery is not shipped).
    ''' </summary>
    Public NotInheritable Class UtilidadesImagem

        Private Sub New()
        End Sub

        ''' <summary>Size in pixels named by a size or type value ("...32x32" gives 32); 16 otherwise.</summary>
        Friend Shared Function Lado(nome As String) As Integer
            If nome.Contains("32") OrElse nome.StartsWith("Large") Then Return 32
            Return 16
        End Function

        Friend Shared Function ProcuraIcone(nome As String, lado As Integer) As Image
            Dim ficheiro = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Icons", nome & ".png")
            If File.Exists(ficheiro) Then
                Using origem = Image.FromFile(ficheiro)
                    Return New Bitmap(origem, lado, lado)
                End Using
            End If
            Return New Bitmap(lado, lado)
        End Function

        Public Shared Function GetDevExpressIcone(nome As String,
                                                  Optional tipo As DevExpress.Utils.Design.ImageType = DevExpress.Utils.Design.ImageType.Colored,
                                                  Optional tamanho As DevExpress.Utils.Design.ImageSize = DevExpress.Utils.Design.ImageSize.Small16x16) As Image
            Return ProcuraIcone(nome, Math.Max(Lado(tipo.ToString()), Lado(tamanho.ToString())))
        End Function

    End Class

End Namespace
