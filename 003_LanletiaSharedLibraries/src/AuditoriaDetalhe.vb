''' <summary>
''' Carries the reason text and mode that SetPosAuditoria copies onto an audit before writing it.
''' </summary>
Public Class AuditoriaDetalhe

    Public Sub New(razao As String, modo As AuditLog.Audit.enumMode)
        Me.Razao = razao
        Me.Modo = modo
    End Sub

    Public Property Razao As String
    Public Property Modo As AuditLog.Audit.enumMode
End Class
