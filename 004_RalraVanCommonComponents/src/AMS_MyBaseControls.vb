''' <summary>
''' Holds shared background colors that the custom editors apply when they switch between search,
''' view-only and normal states.
''' </summary>
Public Class AMS_MyBaseControls

    Public Shared CorPesquisa As System.Drawing.Color
    Public Shared CorConsulta As System.Drawing.Color
    Public Shared CorNormal As System.Drawing.Color
    Public Shared Appearance0 As Infragistics.Win.Appearance

End Class
