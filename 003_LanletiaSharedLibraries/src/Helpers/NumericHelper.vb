Imports System

Namespace Helpers

    Public Class NumericHelper

        Public Sub New()
            'Nothing to do here at the moment.
        End Sub

        ''' <summary>
        ''' Stores both values exactly as given, with no checks; the parameterless constructor
        ''' leaves Identifier at zero and Description at Nothing.
        ''' </summary>
        Public Sub New(ByVal identifier As Int32, ByVal description As String)
            Me.Identifier = identifier
            Me.Description = description
        End Sub

        Public Property Identifier As Int32
        Public Property Description As String

    End Class

End Namespace
