Imports System.Runtime.InteropServices
Imports Lanletia.GalveTor.Shared.Libraries

Namespace Extensions
    Public Module ExtensoesForms
        Private Const WM_SETREDRAW As Integer = 11
        <DllImport("user32.dll")>
        Private Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer,
                                     ByVal wParam As Boolean, ByVal lParam As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Ajusta o tamanho de um popup tomando como base a tela onde está localizado o pai do formulario informado
        ''' </summary>
        ''' <param name="formulario"></param>
        ''' <param name="sizeToDecrease">quantidade de pixels que serão subitraidos da largura e altura da tela para formatar o novo tamanho</param>
        ''' <param name="posicao">posição que o formulario ficará alocado na tela - deve ser definida, pois definir o tamanho, não define a posição inicial do form</param>
        <System.Runtime.CompilerServices.Extension>
        Public Sub AjustarTamanhoPopup(formulario As Form, sizeToDecrease As Integer, posicao As FormStartPosition)
            Dim TargetParent As Control = formulario
            ' Only an owner inside an MDI parent changes the target; otherwise the form's own
            ' screen is used.
            If formulario.Owner IsNot Nothing AndAlso
                    formulario.Owner.MdiParent IsNot Nothing Then
                TargetParent = formulario.Owner.MdiParent
            End If
            Dim Screen As Screen = Nothing
            Try
                Screen = System.Windows.Forms.Screen.FromControl(TargetParent)
            Catch ex As Exception
                Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(ex)
            End Try
            ' A failed lookup is logged rather than rethrown, and the primary screen is used
            ' instead.
            If Screen IsNot Nothing Then
                ' The whole margin comes off each side length: a 1920x1040 working area with 100
                ' gives 1820x940.
                formulario.Width = Screen.WorkingArea.Width - sizeToDecrease
                formulario.Height = Screen.WorkingArea.Height - sizeToDecrease
            Else
                formulario.Width = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - sizeToDecrease
                formulario.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - sizeToDecrease
            End If
            ' Size alone does not place the form, and this applies only if set before the form is
            ' shown.
            formulario.StartPosition = posicao
        End Sub

        ''' <summary>
        ''' Call after SuspendeDesenho. Turning drawing back on does not repaint what changed
        ''' meanwhile, so pass Redraw True unless a repaint happens elsewhere.
        ''' </summary>
        Public Sub ContinuaDesenho(Target As Control, Redraw As Boolean)
            SendMessage(Target.Handle, WM_SETREDRAW, True, IntPtr.Zero)
            If Redraw Then Target.Refresh()
        End Sub


        ''' <summary>
        ''' Each call needs a matching ContinuaDesenho, or the control stays unpainted.
        ''' </summary>
        Public Sub SuspendeDesenho(Target As Control)
            SendMessage(Target.Handle, WM_SETREDRAW, False, IntPtr.Zero)
        End Sub

        Public Sub ContinuaDesenho(Target As Control)
            ContinuaDesenho(Target, True)
        End Sub

    End Module
End Namespace
