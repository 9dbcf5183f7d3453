' Shows a PDF in a pop-up ribbon form and reads its text aloud through AzureServices. The caller
' sets FileName or FileStream, OpenAs and the print/save flags before the form loads, because the
' Load handler reads them once to choose ribbon buttons and load the document. The read-aloud
' buttons then pull text from FileStream or the viewer's selection. While speech plays, the audio
' group shows only the cancel button, and it switches back when speech ends or is cancelled.
Imports DevExpress.XtraBars
Imports DevExpress.XtraPdfViewer.Bars
Imports System.IO
Imports System.Web

Public Class PDFViewer
    Inherits APopUpForm

    Public Enum PDFFileFormat
        Stream
        File
    End Enum

    ''' <summary>
    ''' Both flags are read only in Load and the context-menu handler, so changing them after the
    ''' form is shown affects only later context menus.
    ''' </summary>
    Public Property AllowPrint As Boolean = False
    Public Property AllowSave As Boolean = False
    Public Property FileName As String

    Public Property FileStream As Stream
    ''' <summary>
    ''' Defaults to Stream, the enum's first value, so a caller that only sets FileName must also
    ''' set OpenAs to File.
    ''' </summary>
    Public Property OpenAs As PDFFileFormat

    ' Constructor
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub PDFViewer_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Configura o menu de contexto
        Dim popupMenuIT As PopupMenu = New PopupMenu()
        popupMenuIT.Manager = New BarManager()
        With popupMenuIT
            Dim docAtual As BarButtonItem = New BarButtonItem(.Manager, "Página Atual", 0)
            Dim docSelecion As BarButtonItem = New BarButtonItem(.Manager, "Texto Selecionado", 0)

            .AddItems(New BarItem() {docAtual, docSelecion})
            .Manager.SetPopupContextMenu(Me, popupMenuIT)

            AddHandler docAtual.ItemClick, AddressOf docAtual_ItemClick
            AddHandler docSelecion.ItemClick, AddressOf docSelecion_ItemClick
        End With

        ' BarButtonItem1 plays the whole document on click, and its drop-down offers the current
        ' page or the selected text.
        BarButtonItem1.ButtonStyle = BarButtonStyle.DropDown
        BarButtonItem1.DropDownControl = popupMenuIT

        ' Only the play button starts in the audio group; the cancel button is swapped in later by
        ' AtivaBotaoCancelar and AtualizaBotao.
        PdfAudioRibbonPageGroup1.ItemLinks.Remove(BarButtonItem2)

        If Not Me.DesignMode Then

            txtRibbonControl.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
            txtRibbonControl.Minimized = True

            PdfFileOpenBarItem1.Visibility = BarItemVisibility.Never

            If AllowPrint Then
                PdfFilePrintBarItem1.Visibility = BarItemVisibility.Always
            Else
                PdfFilePrintBarItem1.Visibility = BarItemVisibility.Never
            End If

            If AllowSave Then
                PdfFileSaveAsBarItem1.Visibility = BarItemVisibility.Always
            Else
                PdfFileSaveAsBarItem1.Visibility = BarItemVisibility.Never
            End If

            ' With both print and save hidden, the whole file group is hidden so no empty group
            ' remains.
            If (Not AllowPrint And Not AllowSave) Then PdfFileRibbonPageGroup1.Visible = False

            Select Case OpenAs
                Case PDFFileFormat.Stream
                    txtPdfViewer.LoadDocument(Me.FileStream)
                Case PDFFileFormat.File
                    If IsNothing(Me.FileName) Then
                        ' Err.Raise throws, so the exception leaves the Load handler and the
                        ' document is not loaded.
                        Err.Raise(733001, Me.FileName, "Lanletia - File not defined")
                        Exit Sub
                    End If
                    If Not File.Exists(Me.FileName) Then
                        Err.Raise(733002, Me.FileName, "Lanletia - File does not exist")
                        Exit Sub
                    End If
                    txtPdfViewer.LoadDocument(Me.FileName)
                    ' The read-aloud items take their text from FileStream, so it holds the file too.
                    Me.FileStream = New MemoryStream(File.ReadAllBytes(Me.FileName))
            End Select

            Me.Text = Path.GetFileName(Me.FileName)
            Me.Activate()
            ' The form fills the primary working area minus 100 pixels, e.g. 1920 wide becomes
            ' 1820, and centring leaves 50 pixels on each side.
            Me.Width = Screen.PrimaryScreen.WorkingArea.Size.Width - 100
            Me.Height = Screen.PrimaryScreen.WorkingArea.Size.Height - 100
            Me.CenterToScreen()
            Me.BringToFront()

        End If

    End Sub

    Private Sub txtPdfViewer_PopupMenuShowing(sender As Object, e As DevExpress.XtraPdfViewer.PdfPopupMenuShowingEventArgs) Handles txtPdfViewer.PopupMenuShowing
        Dim barItemLink As BarItemLink, i As Integer
        If Not AllowPrint Then
            ' The loop runs backwards because removing a link shifts later indexes down; a forward
            ' loop would skip the item after each removal.
            For i = e.ItemLinks.Count - 1 To 0 Step -1
                barItemLink = e.ItemLinks.Item(i)
                Select Case barItemLink.Caption
                    ' Captions are matched literally in both languages, so only menu items with
                    ' exactly these captions are removed.
                    Case "Imprimir...", "Print...", "Imprimir página(s)", "Imprimir seção(ões)", "Imprimir página (s)", "Print Section(s)", "Print Page(s)"
                        e.ItemLinks.Remove(barItemLink)
                End Select
            Next
        End If
    End Sub

    Private Sub Form_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' The null-conditional call lets the form close even when no AzureServices instance
        ' exists.
        AzureServices.Instance?.CancelarSintese()
    End Sub


    Private Sub BarButtonItem2_ItemClick(sender As Object, e As EventArgs) Handles BarButtonItem2.ItemClick
        AzureServices.Instance.CancelarSintese()
        AtualizaBotao()
    End Sub

    ' Configura os botões da área de trabalho
    Private Sub AtualizaBotao()
        PdfAudioRibbonPageGroup1.ItemLinks.Clear()
        If AzureServices.Instance.SitetizacaoAtiva Then
            PdfAudioRibbonPageGroup1.ItemLinks.Add(BarButtonItem2)
        Else
            PdfAudioRibbonPageGroup1.ItemLinks.Add(BarButtonItem1)
        End If
    End Sub

    Private Sub AtivaBotaoCancelar()
        PdfAudioRibbonPageGroup1.ItemLinks.Clear()
        PdfAudioRibbonPageGroup1.ItemLinks.Add(BarButtonItem2)
    End Sub

    ''' <summary>
    ''' Shows a warning and returns False when the check fails, so callers exit before changing
    ''' buttons or starting audio.
    ''' </summary>
    Private Function VerificarTexto(text As String) As Boolean

        'Não existe texto para ler
        If (Not text Is Nothing AndAlso text.Replace(vbCrLf, " ") IsNot String.Empty) Then
            Return True
        End If

        MessageController.Instance.ShowMessage(DictionaryController.Instance.GetDictionaryValue("Não existe texto válido selecionado !"), MessageController.enumIcon.Warning)
        Return False

    End Function

    ' Ouvir todo o conteudo do PDF
    Private Async Sub BarButtonItem1_ItemClick(sender As Object, e As EventArgs) Handles BarButtonItem1.ItemClick

        Dim text As String = HttpUtility.HtmlDecode(Lanletia.Shared.Libraries.PDFTools.extractTextFromPDF(Me.FileStream, Nothing))
        If Not VerificarTexto(text) Then Exit Sub

        ' Cancel is shown for the whole Await; AtualizaBotao afterwards restores play once
        ' synthesis reports inactive.
        AtivaBotaoCancelar()
        Await AzureServices.Instance.IniciarAudio(text)
        AtualizaBotao()
    End Sub

    Private Async Sub docAtual_ItemClick(sender As Object, e As EventArgs)
        ' Capturar o texto da pagina
        Dim text As String = HttpUtility.HtmlDecode(Lanletia.Shared.Libraries.PDFTools.extractTextFromPDF(Me.FileStream, txtPdfViewer.CurrentPageNumber))
        If Not VerificarTexto(text) Then Exit Sub

        AtivaBotaoCancelar()
        Await AzureServices.Instance.IniciarAudio(text)
        AtualizaBotao()
    End Sub

    Private Async Sub docSelecion_ItemClick(sender As Object, e As EventArgs)
        ' Capturar o texto selecionado
        Dim text As String = HttpUtility.HtmlDecode(txtPdfViewer.GetSelectionContent().Text)
        If Not VerificarTexto(text) Then Exit Sub

        AtivaBotaoCancelar()
        Await AzureServices.Instance.IniciarAudio(text)
        AtualizaBotao()
    End Sub

End Class
