Imports DevExpress.XtraSplashScreen
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms

Namespace Overlay

    ''' <summary>
    ''' Paints the overlay itself: background, wait animation image, then the message in 16pt
    ''' Tahoma.
    ''' </summary>
    Public Class CustomOverlayPainter
        Inherits OverlayWindowPainterBase
        Private message As String = String.Empty

        Public Sub New()
            ' For the Designer surface.
        End Sub
        Public Sub New(ByVal message As String)
            Me.New()
            Me.message = message
        End Sub

        Protected Overrides Sub Draw(ByVal context As DevExpress.XtraSplashScreen.OverlayWindowCustomDrawContext)
            ' This property must be set to true to specify that drawing is complete.In this case, regular overlay image drawing isn't performed.
            context.Handled = True

            Dim g = context.DrawArgs.Cache
            g.TextRenderingHint = TextRenderingHint.AntiAlias

            Dim f = New Font("Tahoma", 16)
            Dim textSize = g.CalcTextSize(message, f)

            ' Calculate the overlay form bounds.These values can be animated
            ' within the SplashScreenManager.AnimationTimer event handler:
            ' for example, this makes it possible to implement a gradually
            ' appearing or disappearing overlay form.
            Dim bounds = context.DrawArgs.Bounds

            ' Calculate the location of the string: draw it at the center of the overlay form.
            Dim point = New PointF(bounds.Left + bounds.Width / 2 - textSize.Width / 2, bounds.Top + bounds.Height / 3)

            context.DrawBackground()
            context.DrawImage()
            g.DrawString(message, f, Brushes.Black, point)
        End Sub
    End Class
    Public Class OverlayForm
        ' Create a SplashScreenManager.
        Private Shared overlayHandle As IOverlaySplashScreenHandle
        Public Sub ShowOverlay(handle)
            ShowOverlay(handle, "Por favor aguarde")
        End Sub
        Public Sub ShowOverlay(handle As Object, message As String)
            ShowOverlay(handle, message, True)
        End Sub

        Public Sub ShowOverlay(handle As Object, message As String, translate As Boolean)
            ShowOverlay(handle, message, translate, WaitAnimationType.Circle)
        End Sub

        Public Sub ShowOverlay(handle As Object, message As String, translate As Boolean, animationType As WaitAnimationType)
            'Possible values to animationType
            'Circle
            'DotsCircle
            'DotsCircular
            'Line
            'Pie
            If handle IsNot Nothing AndAlso TypeOf handle Is Control AndAlso (TryCast(handle, Control)).IsHandleCreated Then
                Dim messageTranslate As String
                If translate Then
                    ' The message is used as the dictionary key, so pass the untranslated text.
                    messageTranslate = DictionaryController.Instance.GetDictionaryValue(message)
                Else
                    messageTranslate = message
                End If

                ' Display the overlay form. 
                If overlayHandle IsNot Nothing Then
                    CloseOverlay()
                End If


                overlayHandle = SplashScreenManager.ShowOverlayForm(handle, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, New CustomOverlayPainter(messageTranslate), Nothing, Nothing, Nothing, Nothing, animationType, Nothing, Nothing, Nothing, Nothing)


            End If
        End Sub

        Public Sub CloseOverlay()
            ' Close the overlay form. 
            SplashScreenManager.CloseOverlayForm(overlayHandle)
            ' Reset so the next ShowOverlay does not try to close an overlay that is already
            ' closed.
            overlayHandle = Nothing
        End Sub
    End Class
End Namespace
