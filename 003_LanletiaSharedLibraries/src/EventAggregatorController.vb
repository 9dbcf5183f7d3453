''' <summary>
''' Exposes one process-wide EventAggregator, built on first access to Instance; the lazy mode lets
''' only one thread create it.
''' </summary>
Public Class EventAggregatorController
    Private Shared ReadOnly _instance As New Lazy(Of EventAggregator)(Function() New EventAggregator(), System.Threading.LazyThreadSafetyMode.ExecutionAndPublication)

    Public Shared ReadOnly Property Instance() As EventAggregator
        Get
            Return _instance.Value
        End Get
    End Property
End Class
