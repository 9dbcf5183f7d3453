Namespace Global.Lanletia.GalveTor.Shared.Libraries
''' <summary>
''' Gives the tool class that does the work: DevExpress document processing, or Office automation (Interop).
''' </summary>
Public Class OfficeToolsFactory

    Public Enum enumOfficeToolsType
        DevExpress
        Interop
    End Enum

    Public Shared Function GetOfficeTools(fileContents As Byte(), fileName As String, type As enumOfficeToolsType) As Tools
        If type = enumOfficeToolsType.Interop Then
            Return New Global.Lanletia.QuavaTia.OfficeTools.InteropTools(fileContents, fileName)
        End If
        Return New Global.Lanletia.QuavaTia.OfficeTools.DevExpressTools(fileContents, fileName)
    End Function

End Class
End Namespace
