Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Single wait window ("Por favor aguarde") shown while a long operation runs on the UI thread: a small
''' borderless window with a caption and a description, on top of the other windows. Showing it again while it
''' is open changes its texts.
''' </summary>
Public Class WaitFormController
    Private Shared ReadOnly _instance As New Lazy(Of WaitFormController)(Function() New WaitFormController(), System.Threading.LazyThreadSafetyMode.ExecutionAndPublication)

    Public Shared ReadOnly Property Instance() As WaitFormController
        Get
            Return _instance.Value
        End Get
    End Property

    Private janela As Form
    Private lblCaption As Label
    Private lblDescricao As Label

    Public Sub ShowWaitForm()
        ShowWaitForm("Por favor aguarde", "A carregar...")
    End Sub

    Public Sub ShowWaitForm(caption As String, description As String)
        ShowWaitForm(caption, description, True)
    End Sub

    ''' <summary>translate: caption and description are dictionary keys, translated before they are shown.</summary>
    Public Sub ShowWaitForm(caption As String, description As String, translate As Boolean)
        If translate Then
            caption = DictionaryController.Instance.GetDictionaryValue(caption)
            description = DictionaryController.Instance.GetDictionaryValue(description)
        End If
        If janela Is Nothing OrElse janela.IsDisposed Then
            janela = New Form With {.FormBorderStyle = FormBorderStyle.FixedSingle, .ControlBox = False, .ShowInTaskbar = False,
                                    .TopMost = True, .StartPosition = FormStartPosition.CenterScreen, .Size = New Size(260, 80)}
            lblCaption = New Label With {.Dock = DockStyle.Top, .Height = 26, .Font = New Font(janela.Font, FontStyle.Bold), .TextAlign = ContentAlignment.MiddleCenter}
            lblDescricao = New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
            janela.Controls.Add(lblDescricao)
            janela.Controls.Add(lblCaption)
        End If
        lblCaption.Text = caption
        lblDescricao.Text = description
        If Not janela.Visible Then janela.Show()
        janela.Refresh()
    End Sub

    Public Sub CloseWaitForm()
        If janela IsNot Nothing AndAlso Not janela.IsDisposed Then janela.Close()
        janela = Nothing
    End Sub
End Class
