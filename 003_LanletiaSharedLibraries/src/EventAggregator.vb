''' <summary>
''' Routes events to handlers keyed by the compile-time argument type T: Register appends to T's
''' list, creating it on first use, and Publish calls each handler in registration order, or does
''' nothing if none exist. Both hold one shared lock, so handlers run while it is held.
''' </summary>
Public Class EventAggregator
    Private ReadOnly [lock] As New Object()
    Private ReadOnly handlers As New Dictionary(Of Type, List(Of Object))()

    Public Sub Register(Of T As EventArgs)(ByVal handler As EventHandler(Of T))
        SyncLock [lock]
            If Not handlers.ContainsKey(GetType(T)) Then
                handlers.Add(GetType(T), New List(Of Object)())
            End If

            handlers(GetType(T)).Add(handler)
        End SyncLock
    End Sub

    Public Sub Publish(Of T As EventArgs)(ByVal sender As Object, ByVal eventToPublish As T)
        SyncLock [lock]
            If handlers.ContainsKey(GetType(T)) Then
                For Each handler In handlers(GetType(T))
                    DirectCast(handler, EventHandler(Of T)).Invoke(sender, eventToPublish)
                Next
            End If
        End SyncLock
    End Sub
End Class
