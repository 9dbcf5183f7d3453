' Adds the grid's context-menu command handling. Each clicked item carries an operation code that
' is dispatched to layout, export, column-pinning, auto-width, unbound-column or print-preview
' routines. Print preview loads stored print options from JSON once into the opcoesImpressao field
' and applies them to a new printing system and preview form. When that form closes, the settings
' the user left are copied back into the same field, so later previews from this control start
' from them without reloading. The unbound-column routines act only when the focused view is a
' GridView, and they add a column under a freshly generated GUID field name.
Imports DevExpress.Utils
Imports DevExpress.Utils.Extensions
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Card
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Drawing
Imports DevExpress.XtraPrinting.Preview
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSpellChecker.Native
Imports Microsoft.CognitiveServices.Speech
Imports Microsoft.CognitiveServices.Speech.Translation
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports RalraVan.CommonComponents.Extensions

Partial Public Class MyDXGrid
    Inherits GridControl
    Implements IAControl

#Region "Menu"
    ''' <summary>
    ''' Dispatches on the MenuColumnInfo stored in the item's Tag. The sender must be a
    ''' DXMenuCheckItem, or the DirectCast throws. A Nothing tag, or an operation with no matching
    ''' branch, leaves the grid untouched.
    ''' </summary>
    Public Sub OnIssueMenuItemClick(sender As Object, e As EventArgs)
        Dim mi As DXMenuItem = DirectCast(sender, DXMenuCheckItem)
        Dim cInfo As MenuColumnInfo = DirectCast(mi.Tag, MenuColumnInfo)
        If cInfo IsNot Nothing Then
            If cInfo.Operation = MenuColumnInfo.enumOperation.ExportExcel Then
                Export()
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.ExportaAvancado Then
                ExportaAvancado()
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.DeleteLayout Then
                ApagarPesquisa(cInfo.Layout)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.SaveLayout Then
                SaveLayout(cInfo.Layout)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.EditLayout Then
                ' The edit flag is True only when the layout exists, was saved by a supervisor and
                ' belongs to the current user. For example, a supervisor layout with UserId 7
                ' gives True for UtilizadorId 7 and False for 3. A Nothing layout makes the If
                ' return False, so AndAlso never reads UserId.
                EditarPesquisa(cInfo.Layout, CBool(If(cInfo.Layout IsNot Nothing, cInfo.Layout.GravadoPorSupervisor, False) AndAlso cInfo.Layout.UserId = Me.UtilizadorId))
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.ApplyLayout Then
                AplicarPesquisa(cInfo.Layout)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.IsDefaultLayout Then
                PredefinirPesquisa(cInfo.Layout)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.AddUnboundedColumn Then
                AdicionarColunaUnbound()
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.AdicionarColunaUnboundedSQL Then
                AdicionarColunaUnboundSQL()
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.AlterarColunaSQL Then
                AlterarColunaUnboundSQL(cInfo.FieldName)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.RefrescarColunaSQL Then
                ' The refresh call takes a list of field names, so the single clicked column is
                ' wrapped in a one-element list and refreshed against the focused view.
                RecarregarColunasSQL(Me.FocusedView, New List(Of String) From {cInfo.FieldName})
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.EliminarColunaSQL Then
                EliminarColunaSQL(cInfo.FieldName)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.PrintPreview Then
                PrintPreview()
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.SaveLayoutSupervisor Then
                GuardarPesquisaSupervisor(cInfo.Layout)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.ExpandirLinhasSelecionadas Then
                ExpandirColapsarLinhasSelecionadas(True)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.ColapsarLinhasSelecionadas Then
                ExpandirColapsarLinhasSelecionadas(False)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.FixarColunaEsquerda Then
                ' The four pinning operations share FixarColuna and differ only in the FixedStyle
                ' they pass; None unpins the column.
                FixarColuna(cInfo.FieldName, FixedStyle.Left)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.FixarColunaDireita Then
                FixarColuna(cInfo.FieldName, FixedStyle.Right)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.FixarColunaEsquerdaDinamico Then
                FixarColuna(cInfo.FieldName, DevExpress.XtraGrid.Columns.FixedStyle.LeftDynamic)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.DesafixarColuna Then
                FixarColuna(cInfo.FieldName, FixedStyle.None)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.AtivarLarguraAutomatica Then
                MudarLarguraAutomatica(True)
            ElseIf cInfo.Operation = MenuColumnInfo.enumOperation.DesativarLarguraAutomatica Then
                MudarLarguraAutomatica(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies only to a GridView focus; other view kinds are ignored. BestFitColumns runs after
    ''' the mode change so widths are recomputed under the new ColumnAutoWidth setting.
    ''' </summary>
    Private Sub MudarLarguraAutomatica(modo As Boolean)
        Dim gridV As GridView = TryCast(Me.FocusedView, GridView)
        If gridV IsNot Nothing Then
            gridV.OptionsView.ColumnAutoWidth = modo
            gridV.BestFitColumns()
        End If
    End Sub

    Private Sub PrintPreview()
        ' Stored options are read only while the field is empty. After the first preview closes,
        ' the FormClosed handler fills the field, so this lookup is skipped from then on.
        If opcoesImpressao Is Nothing Then
            ' The stored options are looked up by the module (EntradaId), the current user and the
            ' currently applied layout id.
            Dim opcoes = Lanletia.Shared.Libraries.LayoutManager.GetValorBinarioOpcoesImpressaoLayouts(StConnection, UtilizadorId, New Lanletia.Shared.Libraries.LayoutManager.Layout.Filter With {.ModuleName = EntradaId, .Id = Me.CurretLayoutId})
            ' A Nothing or zero-length result leaves opcoesImpressao empty, so the preview opens
            ' with the printing system's own defaults.
            If opcoes IsNot Nothing AndAlso opcoes.Length > 0 Then
                Using ss As New MemoryStream(opcoes)
                    Using reader As New StreamReader(ss)
                        Dim textOpcoes As String = reader.ReadToEnd()
                        ' The bytes are read as text and deserialized straight into
                        ' PrintingSystemXml. With TypeNameHandling.None, type names embedded in
                        ' the JSON do not choose which types get built.
                        opcoesImpressao = JsonConvert.DeserializeObject(Of PrintingSystemXml)(textOpcoes, New JsonSerializerSettings With {.TypeNameHandling = TypeNameHandling.None})
                    End Using

                End Using

            End If
        End If

        ' A fresh PrintingSystem is created for each preview, and the link wraps this grid as the
        ' printable component.
        Dim link As New PrintableComponentLink(New PrintingSystem())
        link.Component = Me
        If opcoesImpressao IsNot Nothing Then
            ' The header is rebuilt with exactly three content strings after clearing, matching
            ' the three slots that the close handler reads back by index.
            With DirectCast(link.PageHeaderFooter, PageHeaderFooter).Header
                .Font = opcoesImpressao.PaginaCabecalhoFonte
                .Content.Clear()
                .Content.Add(opcoesImpressao.PaginaCabecalhoConteudo1)
                .Content.Add(opcoesImpressao.PaginaCabecalhoConteudo2)
                .Content.Add(opcoesImpressao.PaginaCabecalhoConteudo3)
                .LineAlignment = opcoesImpressao.PaginaCabecalhoAlinhamento
            End With
            With DirectCast(link.PageHeaderFooter, PageHeaderFooter).Footer
                .Font = opcoesImpressao.PaginaRodapeFonte
                .Content.Clear()
                .Content.Add(opcoesImpressao.PaginaRodapeConteudo1)
                .Content.Add(opcoesImpressao.PaginaRodapeConteudo2)
                .Content.Add(opcoesImpressao.PaginaRodapeConteudo3)
                .LineAlignment = opcoesImpressao.PaginaRodapeAlinhamento
            End With
            ' IncreaseMarginsByContent decides whether header and footer text may push the page
            ' margins outward.
            DirectCast(link.PageHeaderFooter, PageHeaderFooter).IncreaseMarginsByContent = opcoesImpressao.AumentarMargensPeloConteudo
        End If

        ' The document is generated before the form is configured. The page, watermark and graph
        ' settings below are applied to the already built printing system.
        link.CreateDocument()

        Dim f As New PrintPreviewFormEx
        ' The form shares the link's printing system. Adding the link to Links is what lets the
        ' close handler reach the header and footer through Links(0).
        f.PrintingSystem = link.PrintingSystem
        DirectCast(f.PrintingSystem, PrintingSystem).Links.Add(link)
        If opcoesImpressao IsNot Nothing Then
            With f.PrintingSystem.Watermark
                .PageRange = opcoesImpressao.MarcaAguaPaginas
                .Text = opcoesImpressao.MarcaAguaTexto
                .ImageTiling = opcoesImpressao.MarcaAguaImagemLadoLado
                .Font = opcoesImpressao.MarcaAguaFonte
                .TextTransparency = opcoesImpressao.MarcaAguaTextoTransparente
                .ImageTransparency = opcoesImpressao.MarcaAguaImagemTransparente
                .ForeColor = opcoesImpressao.MarcaAguaCorFrente
                .TextDirection = opcoesImpressao.MarcaAguaDirecaoTexto
                .ImageViewMode = opcoesImpressao.MarcaAguaModoVisaoImagem
                .ShowBehind = opcoesImpressao.MarcaAguaMostraAtras
            End With

            With f.PrintingSystem.Graph
                .BackColor = opcoesImpressao.GraficoCorFundo
                .BorderColor = opcoesImpressao.GraficoCorBordas
                .Modifier = opcoesImpressao.GraficoModificador
                .ForeColor = opcoesImpressao.GraficoCorFrente
                .Font = opcoesImpressao.GraficoFonte
                .PageUnit = opcoesImpressao.GraficoUnidadePagina
                .PageBackColor = opcoesImpressao.GraficoPaginaCorFundo
                .DeviceIndependentPixel = opcoesImpressao.GraficoPixelsDispositivo
                .DefaultFont = opcoesImpressao.GraficoFonteDefault
            End With
            With f.PrintingSystem.PageSettings
                .Landscape = opcoesImpressao.Orientacao
                .BottomMargin = opcoesImpressao.PaginaDefinicoesMargemBaixo
                .LeftMargin = opcoesImpressao.PaginaDefinicoesMargemEsquerda
                .PaperKind = opcoesImpressao.PaginaDefinicoesTipoPapel
                .PaperName = opcoesImpressao.PaginaDefinicoesNomePapel
                .RollPaper = opcoesImpressao.PaginaDefinicoesRoloPapel
                .RightMargin = opcoesImpressao.PaginaDefinicoesMargemDireita
                .TopMargin = opcoesImpressao.PaginaDefinicoesMargemTopo
                .RightMarginF = opcoesImpressao.PaginaDefinicoesMargemDireitaF
                .TopMarginF = opcoesImpressao.PaginaDefinicoesMargemTopoF
                .LeftMarginF = opcoesImpressao.PaginaDefinicoesMargemEsquerdaF
                .BottomMarginF = opcoesImpressao.PaginaDefinicoesMargemBaixoF
            End With

            f.PrintingSystem.PageMargins.Bottom = opcoesImpressao.PaginaMargensBaixo
            f.PrintingSystem.PageMargins.Top = opcoesImpressao.PaginaMargensTopo
            f.PrintingSystem.PageMargins.Left = opcoesImpressao.PaginaMargensEsquerda
            f.PrintingSystem.PageMargins.Right = opcoesImpressao.PaginaMargensDireita
            f.PrintingSystem.PrintingDocument.AutoFitToPagesWidth = opcoesImpressao.AjusteNPaginas
            f.PrintControl.Zoom = opcoesImpressao.Zoom
            f.PrintingSystem.PrintingDocument.ScaleFactor = opcoesImpressao.EscalaFator

            ' Stored page bounds are re-applied as padding in Padding's left, top, right, bottom
            ' order, mirroring how the close handler captures PageBounds sides.
            f.PrintingSystem.PageBounds.ApplyPadding(New System.Windows.Forms.Padding(opcoesImpressao.PaginaLimiteEsquerdo, opcoesImpressao.PaginaLimiteTopo, opcoesImpressao.PaginaLimiteDireita, opcoesImpressao.PaginaLimiteBaixo))
        End If
        ' The handler runs while ShowDialog is still unwinding, before the disposals below, so it
        ' can still read the live printing system.
        AddHandler f.FormClosed, AddressOf PrevisualizarImpressaoForm_FormClosed
        f.ShowDialog()
        ' The printing system reference is taken before the form and link are disposed, so it can
        ' be released last.
        Dim ps = link.PrintingSystem
        f.Dispose()
        link.Dispose()
        ps.Dispose()
    End Sub

    ''' <summary>
    ''' Snapshots the preview's current watermark, graph, page, margin, zoom and header/footer
    ''' settings into opcoesImpressao. A new instance is created if none was loaded, so the next
    ''' PrintPreview call applies these values.
    ''' </summary>
    Private Sub PrevisualizarImpressaoForm_FormClosed(sender As Object, e As EventArgs)
        Dim printEx = DirectCast(sender, PrintPreviewFormEx)
        Dim sys = DirectCast(printEx.PrintingSystem, PrintingSystem)
        If opcoesImpressao Is Nothing Then
            opcoesImpressao = New PrintingSystemXml
        End If
        With opcoesImpressao
            .MarcaAguaTexto = DirectCast(sys.Watermark, PageWatermark).Text
            .MarcaAguaPaginas = sys.Watermark.PageRange
            .MarcaAguaImagemLadoLado = DirectCast(sys.Watermark, PageWatermark).ImageTiling
            .MarcaAguaFonte = DirectCast(sys.Watermark, PageWatermark).Font
            .MarcaAguaTextoTransparente = DirectCast(sys.Watermark, PageWatermark).TextTransparency
            .MarcaAguaImagemTransparente = DirectCast(sys.Watermark, PageWatermark).ImageTransparency
            .MarcaAguaCorFrente = DirectCast(sys.Watermark, PageWatermark).ForeColor
            .MarcaAguaDirecaoTexto = DirectCast(sys.Watermark, PageWatermark).TextDirection
            .MarcaAguaModoVisaoImagem = DirectCast(sys.Watermark, PageWatermark).ImageViewMode

            'sys.Graph
            .GraficoCorFundo = sys.Graph.BackColor
            .GraficoCorBordas = sys.Graph.BorderColor
            .GraficoModificador = sys.Graph.Modifier
            .GraficoCorFrente = sys.Graph.ForeColor
            .GraficoFonte = sys.Graph.Font
            .GraficoUnidadePagina = sys.Graph.PageUnit
            .GraficoPaginaCorFundo = sys.Graph.PageBackColor
            .GraficoPixelsDispositivo = sys.Graph.DeviceIndependentPixel
            .GraficoFonteDefault = sys.Graph.DefaultFont


            'sys.PageSettings

            .PaginaMargensOrientacao = sys.PageSettings.Landscape
            .PaginaDefinicoesMargemBaixo = sys.PageSettings.BottomMargin
            .PaginaDefinicoesMargemEsquerda = sys.PageSettings.LeftMargin
            .PaginaDefinicoesTipoPapel = sys.PageSettings.PaperKind
            .PaginaDefinicoesNomePapel = sys.PageSettings.PaperName
            .PaginaDefinicoesRoloPapel = sys.PageSettings.RollPaper
            .PaginaDefinicoesMargemDireita = sys.PageSettings.RightMargin
            .PaginaDefinicoesMargemTopo = sys.PageSettings.TopMargin
            .PaginaDefinicoesMargemDireitaF = sys.PageSettings.RightMarginF
            .PaginaDefinicoesMargemTopoF = sys.PageSettings.TopMarginF
            .PaginaDefinicoesMargemEsquerdaF = sys.PageSettings.LeftMarginF
            .PaginaDefinicoesMargemBaixoF = sys.PageSettings.BottomMarginF

            .PaginaMargensBaixo = sys.PageMargins.Bottom
            .PaginaMargensTopo = sys.PageMargins.Top
            .PaginaMargensEsquerda = sys.PageMargins.Left
            .PaginaMargensDireita = sys.PageMargins.Right

            ' PageBounds sides are kept here and turned back into padding by PrintPreview.
            .PaginaLimiteEsquerdo = sys.PageBounds.Left
            .PaginaLimiteBaixo = sys.PageBounds.Bottom
            .PaginaLimiteTopo = sys.PageBounds.Top
            .PaginaLimiteDireita = sys.PageBounds.Right

            ' Orientacao is the value PrintPreview writes back to PageSettings.Landscape on the
            ' next preview.
            .Orientacao = sys.Landscape
            .MarcaAguaMostraAtras = DirectCast(sys.Watermark, PageWatermark).ShowBehind

            ' Links(0) is the single link PrintPreview added to this printing system.
            .PaginaCabecalhoFonte = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Header.Font

            ' Zoom comes from the form's print control rather than the printing system, matching
            ' where PrintPreview sets it.
            .Zoom = printEx.PrintControl.Zoom
            .AjusteNPaginas = sys.PrintingDocument.AutoFitToPagesWidth
            .EscalaFator = sys.PrintingDocument.ScaleFactor
            ' A non-empty header is read at indexes 0 to 2, so at least three entries are
            ' expected, as PrintPreview writes. With no entries, all three slots become empty
            ' strings.
            If DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Header.Content.Count > 0 Then
                .PaginaCabecalhoConteudo1 = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Header.Content(0)
                .PaginaCabecalhoConteudo2 = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Header.Content(1)
                .PaginaCabecalhoConteudo3 = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Header.Content(2)
            Else
                .PaginaCabecalhoConteudo1 = String.Empty
                .PaginaCabecalhoConteudo2 = String.Empty
                .PaginaCabecalhoConteudo3 = String.Empty
            End If

            .PaginaCabecalhoAlinhamento = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Header.LineAlignment
            .PaginaRodapeFonte = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Footer.Font
            ' The footer follows the same three-slot rule as the header.
            If DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Footer.Content.Count > 0 Then
                .PaginaRodapeConteudo1 = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Footer.Content(0)
                .PaginaRodapeConteudo2 = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Footer.Content(1)
                .PaginaRodapeConteudo3 = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Footer.Content(2)
            Else
                .PaginaRodapeConteudo1 = String.Empty
                .PaginaRodapeConteudo2 = String.Empty
                .PaginaRodapeConteudo3 = String.Empty
            End If

            .PaginaRodapeAlinhamento = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).Footer.LineAlignment
            .AumentarMargensPeloConteudo = DirectCast(sys.Links(0).PageHeaderFooter, PageHeaderFooter).IncreaseMarginsByContent
        End With

    End Sub

#Region "Coluna Unbounded"
    ''' <summary>
    ''' Asks the user for a name, data type, format and mask, then adds an expression-driven column.
    ''' The GUID field name cannot collide with a bound field, and the column is made read-only
    ''' because its values come from the expression.
    ''' </summary>
    Private Sub AdicionarColunaUnbound()
        Dim gridV As GridView = TryCast(Me.FocusedView, GridView)
        If gridV IsNot Nothing Then
            Dim f As New ConfiguraNovaColunaForm
            If f.ShowDialog = DialogResult.OK Then
                Dim NovoBindingId = Guid.NewGuid.ToString
                gridV.AddColumn(New Extensions.Extensions.Column With {.FieldName = NovoBindingId, .Caption = f.NomeColuna, .Width = 100, .Visible = True})
                gridV.Columns(NovoBindingId).OptionsColumn.AllowEdit = False
                gridV.Columns(NovoBindingId).ShowUnboundExpressionMenu = True
                ' The dialog's data type is cast directly to UnboundColumnType, so its numeric
                ' values must line up with that enum.
                gridV.Columns(NovoBindingId).UnboundType = CType(f.TipoDados, DevExpress.Data.UnboundColumnType)
                ' FormatType is set only when the dialog returned a non-empty format. The mask
                ' likewise replaces the FormatString only when one was entered.
                If Not String.IsNullOrEmpty(CStr(f.Formato)) Then
                    gridV.Columns(NovoBindingId).DisplayFormat.FormatType = CType(f.Formato, DevExpress.Utils.FormatType)
                End If
                If Not String.IsNullOrEmpty(f.Mascara) Then
                    gridV.Columns(NovoBindingId).DisplayFormat.FormatString = f.Mascara
                End If
                ' The expression editor mode is set on the whole view, so it applies to the editor
                ' opened for any unbound column here.
                gridV.OptionsBehavior.UnboundColumnExpressionEditorMode = ExpressionEditorMode.VisualAndText
                ' When requested, the expression editor opens at once on the new column so the
                ' user can define its formula right away.
                If f.AbreEditor Then
                    gridV.ShowUnboundExpressionEditor(gridV.Columns(NovoBindingId))
                End If
                ' Value filter mode makes the filter work on the computed values rather than on
                ' display text.
                gridV.Columns(NovoBindingId).FilterMode = ColumnFilterMode.Value
            End If
            ' The dialog is disposed whether the user confirmed or cancelled.
            f.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Adds a column whose values come from a user-entered SQL query. The dialog receives the
    ''' connection and the view's current fields so the query can be checked against them before OK.
    ''' </summary>
    Private Sub AdicionarColunaUnboundSQL()
        Dim gridV As GridView = TryCast(Me.FocusedView, GridView)
        If gridV IsNot Nothing Then
            Dim campos As List(Of Lanletia.Shared.Libraries.Helpers.StringHelper) = ObterCamposView(gridV)
            Dim f As New AdicionarColunaSQLForm(StConnection, campos)
            If f.ShowDialog = DialogResult.OK Then
                ' The field name is "AmbSql_" followed by a 36-character GUID, and the prefix
                ' marks the column as SQL-backed.
                Dim NovoBindingId = String.Format("AmbSql_{0}", Guid.NewGuid.ToString)
                gridV.AddColumn(New Extensions.Extensions.Column With {.FieldName = NovoBindingId, .Caption = f.NomeColuna, .Width = 100, .Visible = True})
                gridV.Columns(NovoBindingId).OptionsColumn.AllowEdit = False
                gridV.Columns(NovoBindingId).ShowUnboundExpressionMenu = True
                ' The column is typed String whatever the query returns.
                gridV.Columns(NovoBindingId).UnboundType = DevExpress.Data.UnboundColumnType.String
                gridV.OptionsBehavior.UnboundColumnExpressionEditorMode = ExpressionEditorMode.VisualAndText
                gridV.Columns(NovoBindingId).FilterMode = ColumnFilterMode.Value
                ' The query and the auto-reload choice travel with the column as JSON in its Tag.
                gridV.Columns(NovoBindingId).Tag = JsonConvert.SerializeObject(New TagColunaSQL With {.Query = f.Query, .RecarregarDadosAutomatico = f.RecarregarAutomaticamente})
                ' Values are loaded immediately only when auto-reload was chosen. Otherwise no
                ' load is triggered here, and the column can be filled later through the refresh
                ' menu operation.
                If f.RecarregarAutomaticamente Then
                    RecarregarColunasSQL(gridV, New List(Of String) From {NovoBindingId})
                End If
                ' The success message appears only on the OK path, after the column has been
                ' added.
                MessageController.Instance.ShowMessage("Coluna validada e adicionada com sucesso!", MessageController.enumIcon.Success)
            End If
            f.Dispose()
        End If
    End Sub
#End Region


#End Region
End Class
