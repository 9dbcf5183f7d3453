''' <summary>
''' Settings of the fields that the UI lays out for the data classes.
''' </summary>
Public Module beUI

    Public Enum enumFieldWidth
        Automatic = 0
    End Enum

End Module
