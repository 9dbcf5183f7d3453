''' <summary>Small controls: QR code image, signature canvas, photo, rating and the like.</summary>
<Collection("i15 janelas")>
Public Class WidgetTests

    <Fact>
    Public Sub QRCode_ReadsBackAsTheTextGiven()
        ' The text includes the characters ?, & and =, so the round trip also checks that they
        ' survive encoding.
        Dim texto = "https://lanletia.example/doc?id=42&lingua=pt"
        ' Encodes at 240 by 240 and decodes with ZXing; ?. turns a failed decode into Nothing, so
        ' the assertion fails on the value instead of throwing.
        Using img = DirectCast(Reporting.Utils.CreateQRCodeBarCodeAsImage(texto, 240, 240, False), Bitmap)
            Assert.Equal(texto, New ZXing.BarcodeReader().Decode(img)?.Text)
        End Using
        ' The byte-array path is checked on its own: the 200 by 200 PNG bytes are loaded back into
        ' a Bitmap and decoded.
        Dim png = Reporting.Utils.CreateQRCodeBarCodeAsByte(texto, 200, 200, False, Imaging.ImageFormat.Png)
        Using ms As New MemoryStream(png), img As New Bitmap(ms)
            Assert.Equal(texto, New ZXing.BarcodeReader().Decode(img)?.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FormularioQuadrado_KeepsTheFrameSquareWhileAnEdgeOrCornerIsDragged()
        ' Unmanaged block sized for the four-field RECT sent as lParam; Finally frees it even when
        ' an assertion fails.
        Dim lparam = Runtime.InteropServices.Marshal.AllocHGlobal(16)
        Try
            Using f As New FormularioQuadrado
                f.Show()
                Assert.False(f.MaximizeBox)
                ' The frame being dragged comes in WM_SIZING's rectangle (wParam the edge); the form writes back the square one.
                For Each caso In {(2, New FormularioQuadrado.RECT With {.Left = 10, .Top = 20, .Right = 310, .Bottom = 120}, New FormularioQuadrado.RECT With {.Left = 10, .Top = 20, .Right = 310, .Bottom = 320}),
                                  (4, New FormularioQuadrado.RECT With {.Left = 10, .Top = 20, .Right = 310, .Bottom = 120}, New FormularioQuadrado.RECT With {.Left = 210, .Top = 20, .Right = 310, .Bottom = 120})}
                    ' Each case is (wParam, rectangle sent, rectangle expected). With 2, the 300
                    ' by 100 frame keeps its width and Bottom moves from 120 to 320. With 4, it
                    ' keeps its height and Left moves from 10 to 210, giving 100 by 100.
                    Runtime.InteropServices.Marshal.StructureToPtr(caso.Item2, lparam, False)
                    ' Message.Create builds the message directly, so no real mouse drag is needed.
                    Dim args = New Object() {Message.Create(f.Handle, 532, New IntPtr(caso.Item1), lparam)}
                    ' WndProc is protected, so reflection calls it; the form rewrites the memory
                    ' at lparam in place, and that memory is read back below.
                    GetType(FormularioQuadrado).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, args)
                    Assert.Equal(caso.Item3, Runtime.InteropServices.Marshal.PtrToStructure(Of FormularioQuadrado.RECT)(lparam))
                Next
            End Using
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(lparam)
        End Try
    End Sub

    ''' <summary>Raises a control's protected On&lt;evento&gt; as the user's mouse would.</summary>
    Private Shared Sub Evento(c As Control, evento As String, args As EventArgs)
        ' The method is looked up on Control, so only handlers that Control declares can be
        ' reached; Invoke dispatches virtually, so a control's override runs.
        GetType(Control).GetMethod("On" & evento, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {args})
    End Sub

    Private Shared Sub Traco(c As Control, de As Point, ate As Point)
        ' One stroke is a left-button press at de, a single move to ate and a release there.
        Evento(c, "MouseDown", New MouseEventArgs(MouseButtons.Left, 1, de.X, de.Y, 0))
        Evento(c, "MouseMove", New MouseEventArgs(MouseButtons.Left, 0, ate.X, ate.Y, 0))
        Evento(c, "MouseUp", New MouseEventArgs(MouseButtons.Left, 1, ate.X, ate.Y, 0))
    End Sub

    <Fact>
    Public Sub Signature_DrawnOnTheCanvas_ComesBackAsAnImage()
        Dim assinatura As Image = Nothing
        ' The answer clears the canvas, draws one stroke from (5,5) to (60,30) and clicks Save,
        ' which ShowDialog below must end with OK.
        LayoutTests.Responde(Of PicSignature)(
            Sub(dlg)
                Dim tela = DirectCast(dlg.Controls.Find("PictureCanvas1", True)(0), PictureCanvas)
                tela.Clear()
                Traco(tela, New Point(5, 5), New Point(60, 30))
                DirectCast(dlg.Controls.Find("txtOkCancelOperation", True)(0), OkCancelOperation).ButtonSave.PerformClick()
            End Sub)
        Using dlg As New PicSignature
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            assinatura = dlg.Assinatura
        End Using
        Using bmp As New Bitmap(assinatura)
            ' The stroke's midpoint is (32.5,17.5), so pixel (33,17) must be dark. At x=50 the
            ' line runs near y=25, so (50,5) must stay white.
            Assert.True(bmp.GetPixel(33, 17).GetBrightness() < 0.3)
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(50, 5).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub Photo_LoadedShownAndCleared()
        Using f As New Form, foto As New uclFoto
            f.Controls.Add(foto)
            f.Show()
            Dim png As Byte()
            Using bmp As New Bitmap(300, 200), ms As New MemoryStream
                Using g = Graphics.FromImage(bmp)
                    g.Clear(Color.Red)
                End Using
                bmp.Save(ms, Imaging.ImageFormat.Png)
                png = ms.ToArray()
            End Using
            ' A 300 by 200 solid red PNG; the thumbnail is still expected at 128 by 128 although
            ' the source is not square.
            foto.FotoFullSize_Bytes = png
            Assert.True(CBool(foto.HasImage))
            Assert.Equal(New Size(300, 200), foto.FotoFullSize.Size)
            Using ms As New MemoryStream(foto.FotoThumb_Bytes), thumb As New Bitmap(ms)
                Assert.Equal(New Size(128, 128), thumb.Size)
            End Using
            ' "Adicionar" with a file that is not a picture: the photo stays and the code's own message is shown.
            Dim naoImagem = Path.Combine(Path.GetTempPath(), "t16-nao-imagem.txt")
            File.WriteAllText(naoImagem, "texto")
            ' The file name is preset on the private dialog, so pressing its Open button picks the
            ' text file.
            DirectCast(Membro16(foto, "OpenFileDialog1"), OpenFileDialog).FileName = naoImagem
            Dim janelas As New List(Of Form)
            Respondendo16(Sub() Membro16(foto, "btnAdd").PerformClick(), Sub(j)
                                                                             janelas.Add(j)
                                                                             ' The first modal window is the file dialog,
                                                                             ' answered with its Open button. The next one, the
                                                                             ' code's own message, is answered OK.
                                                                             If janelas.Count = 1 Then Todos(j).OfType(Of Button).Single(Function(b) b.Text = "Open").PerformClick() Else j.DialogResult = DialogResult.OK
                                                                         End Sub)
            ' Exactly two windows are expected: the file dialog and the message.
            Assert.Equal(2, janelas.Count)
            ' The rejected file leaves the earlier 300 by 200 photo in place.
            Assert.Equal(New Size(300, 200), foto.FotoFullSize.Size)
            foto.Limpar()
            Assert.False(CBool(foto.HasImage))
            Assert.Null(foto.FotoFullSize_Bytes)
        End Using
    End Sub

    <Fact>
    Public Sub Freehand_DrawsThePointsFollowed()
        ' Points is given an empty list because the test adds a point to it directly.
        Dim mao As New Freehand With {.ForeColor = Color.Blue, .BorderWidth = 3, .Points = New List(Of Point)}
        mao.StartDrawing(New Point(10, 10))
        mao.Points.Add(New Point(40, 10))
        mao.EndDrawing(New Point(70, 10))
        Using bmp As New Bitmap(100, 30)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                mao.Draw(g)
            End Using
            ' (55,10) lies between (40,10) and the end point (70,10), so it is blue only if the
            ' segment up to EndDrawing's point is drawn.
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(55, 10).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub Rating_StarClickedSetsTheValue_UnlessReadOnly()
        Using estrelas As New MyRating
            estrelas.CreateControl()
            Dim e3 = DirectCast(estrelas.Controls.Find("e3", True)(0), PictureBox)
            ' Raises Click on the third star box through Control.OnClick, as a mouse click would.
            Evento(e3, "Click", EventArgs.Empty)
            Assert.Equal(3, estrelas.azs)
            Assert.NotNull(e3.Image)
            estrelas.MyReadOnly = True
            ' With MyReadOnly on, a click on the fifth star must leave the value at 3.
            Evento(DirectCast(estrelas.Controls.Find("e5", True)(0), PictureBox), "Click", EventArgs.Empty)
            Assert.Equal(3, estrelas.azs)
        End Using
    End Sub

    <Fact>
    Public Sub Totalizador_ShowsTheCountAndKeepsItsCaptionWhenUpdated()
        Using tot As New Totalizador
            ' Caption, icon, count 5, then two colours; the last one is expected below as the
            ' count label's fore colour.
            tot.Initialize("Abertos", New Bitmap(16, 16), 5, Color.Red, Color.White)
            Dim contagem = tot.Controls.Find("LabelCount", True)(0)
            Assert.Equal("5", contagem.Text)
            tot.AtualizaContador(12)
            Assert.Equal("12", contagem.Text)
            ' Updating to 12 must change only the count label and leave the caption "Abertos".
            Assert.Equal("Abertos", tot.Controls.Find("LabelText", True)(0).Text)
            Assert.Equal(Color.White, contagem.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub TileLayout_ShowsTheListsTiles_ARefreshDropsTheRemoved_AndAClickGivesTheTile()
        ' The layout is expected to key tiles as TagTypeName and id joined by an underscore
        ' (LINK_12, LINK_13), and groups as GROUP_ plus the id.
        Dim vendas As New ComponentesVisuais.MyTileLayout.MyTile("12", "Vendas", DevExpress.XtraEditors.TileItemSize.Medium) With {.TagTypeName = "LINK"}
        Dim compras As New ComponentesVisuais.MyTileLayout.MyTile("13", "Compras", DevExpress.XtraEditors.TileItemSize.Wide) With {.TagTypeName = "LINK"}
        Dim grupos As New List(Of ComponentesVisuais.MyTileLayout.MyTileGroup) From {New ComponentesVisuais.MyTileLayout.MyTileGroup("G1", "Documentos", New List(Of ComponentesVisuais.MyTileLayout.MyTile) From {vendas, compras})}
        Using f As New Form, mosaico As New ComponentesVisuais.MyTileLayout
            f.Controls.Add(mosaico)
            f.Show()
            mosaico.Inicia(Conexao, grupos)
            Assert.Equal("Documentos", mosaico.ExistsGroup("GROUP_G1").Text)
            Assert.NotNull(mosaico.ExistsTile("LINK_13"))
            ' The same list object given to Inicia is changed in place; after MyRefreshTiles the
            ' removed tile must be gone.
            grupos(0).Tiles.Remove(compras)
            mosaico.MyRefreshTiles()
            Assert.Null(mosaico.ExistsTile("LINK_13"))
            Dim clicado As Object = Nothing
            AddHandler mosaico.MyTileClickEvent, Sub(o) clicado = o
            ' Finds the one button whose Tag is the LINK_12 tile; a left MouseUp on it must raise
            ' MyTileClickEvent with the vendas object itself.
            Dim botao = Todos(mosaico).OfType(Of Button).Single(Function(b) b.Tag Is mosaico.ExistsTile("LINK_12"))
            Evento(botao, "MouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            Assert.Same(vendas, clicado)
        End Using
    End Sub

End Class
