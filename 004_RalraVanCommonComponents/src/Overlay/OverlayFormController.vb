' Returns one shared OverlayForm, created on first access with thread-safe lazy initialization.
Namespace Overlay
Public Class OverlayFormController
	Private Shared ReadOnly _instance As New Lazy(Of OverlayForm)(Function() New OverlayForm(), System.Threading.LazyThreadSafetyMode.ExecutionAndPublication)

	Public Shared ReadOnly Property Instance() As OverlayForm
		Get
			Return _instance.Value
		End Get
	End Property
End Class
End Namespace
