' Describes an icon with an ID, a description and two images named 16 and 32, and a service that
' loads every icon from a connection.
Imports System.Drawing

Namespace Interfaces.Icons

    Public Interface IIcon

        Property ID As Integer
        Property Descricao As String
        ReadOnly Property Imagem16 As Image
        ReadOnly Property Imagem32 As Image

    End Interface

    Public Interface IIconsService

        Function GetIcons(connectionString As String) As IEnumerable(Of IIcon)

    End Interface

End Namespace
