Namespace Lanletia.GalveTor.Shared.Libraries
''' <summary>
''' Declares no members and is visible only inside this assembly.
''' </summary>
Friend Class OfficeToolsFactory
End Class
End Namespace
